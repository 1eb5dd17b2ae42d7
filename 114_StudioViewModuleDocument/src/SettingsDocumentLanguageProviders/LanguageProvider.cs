/*
 * Asks the user to pick one language from those a data facade reports for a given protocol, folder
 * type, device type and device model. The four values are set through write-only properties before
 * GetString is called. Until all of them are set, or while no facade is present, GetString returns
 * an empty string without showing anything. When called off the UI thread, GetString re-runs
 * itself on the active form's thread through Invoke, so the dialog is created on that thread.
 */
using System;
using System.Collections.ObjectModel;
using System.Windows.Forms;

using Melrovex.Globalization;
using Studio.Data.Facade;
using Studio.Data.Facade.Workers;
using Studio.Infrastructure;
using Studio.View.Module.Document.Dialogs;

namespace Studio.View.Module.Document.SettingsDocumentLanguageProviders
{
    /// <summary>
    /// Represents the language provider.
    /// </summary>
    public class LanguageProvider : ILanguageProvider, IStringProvider
    {
        private delegate string GetStringDelegate();
        #region Attributes

        /// <summary>
        /// The value -1 and empty strings mark a setting that has not been made yet, and GetString
        /// treats any of them as not ready.
        /// </summary>
        private int                         mFolderType = -1;
        private int                         mProtocol = -1;
        private string                      mDeviceModel = String.Empty;
        private string                      mDeviceType = String.Empty;
        private IDataFacade                 mDataFacade = null;

        #endregion
        #region Properties        
        /// <summary>
        /// Sets the folder type.
        /// </summary>
        public int FolderType
        {
            set
            {
                this.mFolderType = value;
            }
        }
        /// <summary>
        /// Sets the protocol.
        /// </summary>
        public int Protocol
        {
            set
            {
                this.mProtocol =value;
            }
        }
        /// <summary>
        /// Sets the device model.
        /// </summary>
        public string deviceModel
        {
            set 
            { 
                this.mDeviceModel = value; 
            }
        }
        /// <summary>
        /// Sets the device type.
        /// </summary>
        public string deviceType
        {
            set 
            { 
                this.mDeviceType = value; 
            }
        }
        #endregion
        #region Constructor
        /// <summary>
        /// Initializes a new instance of the <see cref="LanguageProvider"/> class.
        /// </summary>
        public LanguageProvider( IDataFacade dataFacade )
        {
            this.mDataFacade = dataFacade;
        }
        #endregion
        /// <summary>
        /// Gets the string.
        /// </summary>
        /// <returns>The selected language, or an empty string.</returns>
        public string GetString()
        {
            // Invoke blocks until the marshalled call returns, and its result is cast back to
            // string. The re-entered call then sees InvokeRequired as false and takes the normal
            // path.
            if (ServicesManager.Get<IApplicationController>().GetActiveForm().InvokeRequired)
            {
                return (string)ServicesManager.Get<IApplicationController>().GetActiveForm().Invoke(new GetStringDelegate(this.GetString));
            }
            if (this.mDataFacade == null || this.mProtocol == -1 || this.mFolderType == -1 || string.IsNullOrEmpty(this.mDeviceType) || string.IsNullOrEmpty(this.mDeviceModel))
            {
                return string.Empty;
            }

            string lResult = string.Empty;

            ReadOnlyCollection<string> lLanguages = this.mDataFacade.GetAvailableLanguages( this.mProtocol, 
                                                                                       this.mFolderType, 
                                                                                       this.mDeviceType, 
                                                                                       this.mDeviceModel );
            // When no languages are available, the result is empty and the dialog is not opened.
            if ( lLanguages.Count < 1)
            {
                return lResult;
            }

            // The using block disposes the dialog whether or not the user confirms.
            using (DialogStringSelection lDialog = new DialogStringSelection(
                        lLanguages,
                        LanguageResources.GetString("Language"),
                        LanguageResources.GetString("ChooseALanguageAndPressOK"),
                        LanguageResources.GetString("AvailableLanguages") + ":",
                        LanguageResources.GetString("Language")))
            {
                // The dialog is shown modally with the active form as owner. Any result other than
                // OK, such as Cancel or closing the window, leaves the result empty.
                if (lDialog.ShowDialog(ServicesManager.Get<IApplicationController>().GetActiveForm()) == DialogResult.OK)
                {
                    lResult = lDialog.Language;
                }
            }
            return lResult;
        }
    }
}
