/*
 * Presents IEC 103 settings documents. The constructor attaches a PSL document, and
 * EditSettingItem keeps it in step with edits. PrepareSettingsFileWrapper picks a data-model
 * language from the device's reference/regional pair. It checks that language against the
 * installed data models, asking the user when it is missing, and then opens the file wrapper that
 * the other operations read through FileWrapper. LoadToView fills the view from that wrapper on a
 * background worker. The remaining methods open dialogs for copying subsets, version design and
 * item properties, or find a setting by its record number.
 */
namespace Studio.View.Module.IEC103.Documents.Settings.Presenter
{
    using System;
    using System.Collections.ObjectModel;
    using System.Windows.Forms;
    using Melrovex.Globalization;
    using Studio.Infrastructure;
    using Studio.MsgBox;
    using Studio.Data.Driver;
    using Studio.Data.Driver.File.Iec103;
    using Studio.Data.Facade.Workers;
    using Studio.Data.Library;
    using Studio.Data.Model.Configuration;
    using Studio.Data.Model;
    using Studio.Settings.Properties;
    using Studio.View.Module.Document;
    using Studio.View.Module.Document.Dialogs;
    using Studio.View.Module.IEC103.Dialogs;
    using Studio.View.Module.Document.SettingsDocumentClipboards;
    using Studio.View.Module.Document.Editors;
    using Melrovex.TLV.Tree;
    using Studio.View.Module.IEC103.Dialogs.DesignVersion;
    using System.Linq;

    public class IEC103SettingsDocumentPresenter : SettingsDocumentPresenter
    {
        #region Private constant Fields

        /// <summary>
        /// Codes a caller may pass as language to get the first (REF) or second (REG) part of the
        /// device's language pair.
        /// </summary>
        private const string ReferenceLanguageCode = "REF";
        private const string RegionalLanguageCode = "REG";

        #endregion

        #region Constructors & Destructors

        /// <summary>
        /// Initializes a new instance of the <see cref="IEC103SettingsDocumentPresenter"/> class.
        /// </summary>
        /// <param name="view">The view.</param>
        /// <param name="settingsDocumentModel">The settings document model.</param>
        internal IEC103SettingsDocumentPresenter(ISettingsDocumentView view, SettingsDocumentModel settingsDocumentModel, SettingsDocumentClipboard settingsDocumentClipboard, SettingsDocumentEditor settingsDocumentEditor) : base(view, settingsDocumentModel, settingsDocumentClipboard, settingsDocumentEditor)
        {
            // The view is cast to SettingsDocument, so a view of any other type makes construction
            // throw InvalidCastException.
            IEC103PSLDocument pslDoc = new IEC103PSLDocument((SettingsDocument)view, this);
            this.SetPSLDocument(pslDoc);
        }

        #endregion

        #region Properties

        #endregion

        #region Methods

        #region Any 
        public override void CopySubSet()
        {
            // Needs an opened AIec103FileByDotNet; otherwise the command does nothing and shows no
            // message.
            AIec103FileByDotNet fileWrapper = FileWrapper as AIec103FileByDotNet;
            if (fileWrapper == null || !fileWrapper.IsOpened())
            {
                return;
            }

            int[] subsets = fileWrapper.GetSubsetsList();
            // A subset copy needs a source and a different target, so fewer than two subsets is
            // reported as nothing to copy.
            if (subsets == null || subsets.Length < 2)
            {
                StudioMessageBox.Show(LanguageResources.GetString("NothingToCopy"), LanguageResources.GetString("Error"), MessageBoxButtons.OK, MessageBoxIcon.Error);
                return;
            }

            using (DialogCopySubset copyDialog = new DialogCopySubset(subsets))
            {
                if (copyDialog.ShowDialog() != DialogResult.OK)
                {
                    return;
                }

                // On success the view is refreshed before the confirmation appears, so the copied
                // values are already on screen.
                if (fileWrapper.CopySubset(copyDialog.Source, copyDialog.Target))
                {
                    string SubsetSuccessfulCopy = string.Format(LanguageResources.GetString("IthemHasBeenSuccessfullyCopiedToItem"),
                                                    string.Format("{0} {1}", LanguageResources.GetString("ParameterSubset"), copyDialog.Source),
                                                    string.Format("{0} {1}", LanguageResources.GetString("ParameterSubset"), copyDialog.Target),
                                                    " " + LanguageResources.GetString("CopyingDisclaimer"));
                    ViewInstance.UpdateView();
                    StudioMessageBox.Show(LanguageResources.GetString(SubsetSuccessfulCopy), LanguageResources.GetString("Information"), MessageBoxButtons.OK, MessageBoxIcon.Information);
                }
                else
                {
                    StudioMessageBox.Show(LanguageResources.GetString("OperationFail"), LanguageResources.GetString("Error"), MessageBoxButtons.OK, MessageBoxIcon.Error);
                }
            }
        }

        protected override void LoadToView(MarkAsNonModified markAsNonModified)
        {
            // The validator is built from the current wrapper, proxy and facade and handed to the
            // reader worker, which checks the file while loading it.
            IEC103SettingsFileValidator settingsFileValidator = new IEC103SettingsFileValidator(FileWrapper, FileProxy, DataFacade);

            SettingsDocumentFileWorkerWithMessages backgroundWorker = new IEC103SettingsDocumentReadFromFile(FileWrapper as AIec103File, ViewInstance, settingsFileValidator, markAsNonModified);

            // The loop keeps this call from returning until the worker finishes, while
            // Application.DoEvents keeps the UI responsive; callers therefore see the loaded view
            // on return.
            backgroundWorker.RunWorkerAsync();
            while (backgroundWorker.IsBusy)
            {
                Application.DoEvents();
            }
        }

        protected override void PrepareSettingsFileWrapper(IFileProxy fileProxy, string dataModel, string language)
        {
            // FileWrapper is only set when the protocol is supported and a driver manager exists;
            // otherwise the method returns without a wrapper. Without a parent device the language
            // is used as given and the wrapper is still created.
            int protocolType = fileProxy.ProtocolType;

            if (DataFacade.IsDriverSupported((ProtocolTypeEnum)protocolType)) //ex IEC103
            {
                IDriverManager driverManager = DataFacade.Drivers.GetManager(protocolType);

                if (driverManager != null) //ex iec103dnp etc.. = IEC103DotNetDriver
                {
                    DataDevice device = fileProxy.Data.GetFirstParentByType<DataDevice>();

                    if (device != null)
                    {

                        IsTemplate = device.IsTemplate;

                        // device.Language must hold a reference and a regional code separated by
                        // '/', for example "en/fr" gives langRef "en" and langReg "fr"; a value
                        // without '/' makes langs[1] throw.
                        string[] langs = device.Language.Split('/');
                        string langRef = langs[0];
                        string langReg = langs[1];

                        // With no language requested, the IEC103DataModelLanguage user setting
                        // chooses the reference code (true) or the regional one; a REF or REG
                        // request is mapped, and any other value is kept as a literal language
                        // code.
                        if (String.IsNullOrEmpty(language))
                        {
                            if (Settings.Default.IEC103DataModelLanguage)
                            {
                                language = langRef;
                            }
                            else
                            {
                                language = langReg;
                            }
                        }
                        else
                        {
                            if (language == ReferenceLanguageCode) language = langRef;
                            else if (language == RegionalLanguageCode) language = langReg;
                        }

                        ReadOnlyCollection<string> availableLanguages = DataFacade.GetAvailableLanguages(protocolType, 1, device.Type, device.Model);

                        if (availableLanguages.Count > 0)
                        {
                            // Asks the user when the chosen language has no data model; Yes opens
                            // a list of the available languages, and OK there replaces the
                            // language.
                            if (!availableLanguages.Contains(language))
                            {
                                string message = LanguageResources.GetString("NoMatchingDataModelInSelectedLanguage") + " " + language + "." + Environment.NewLine + LanguageResources.GetString("DoYouWishToUseADataModelInAnotherLanguage");

                                DialogResult result = StudioMessageBox.Show(ServicesManager.Get<IApplicationController>().GetActiveForm(), message, LanguageResources.GetString("Warning"), MessageBoxButtons.YesNo, MessageBoxIcon.Warning);

                                if (result == DialogResult.Yes)
                                {
                                    using (DialogStringSelection selection = new DialogStringSelection(
                                        availableLanguages,
                                        LanguageResources.GetString("Language"),
                                        LanguageResources.GetString("ChooseALanguageAndPressOK"),
                                        LanguageResources.GetString("AvailableLanguages") + ":",
                                        LanguageResources.GetString("Language")
                                        ))
                                    {

                                        result = selection.ShowDialog(ServicesManager.Get<IApplicationController>().GetActiveForm());
                                        if (result == DialogResult.OK)
                                        {
                                            language = selection.Language;
                                        }
                                    }
                                }


                                // result is reused across both dialogs, so answering No or
                                // cancelling the selection list both close the view without
                                // creating a wrapper.
                                if (result == DialogResult.No || result == DialogResult.Cancel)
                                {
                                    this.ViewInstance.Close();
                                    return;
                                }
                            }
                        }
                        else
                        {
                            // An empty list means no data model is installed for this device type
                            // and model, so the document cannot be opened.
                            StudioMessageBox.Show(LanguageResources.GetString("DataModelIsNotInstalled"), LanguageResources.GetString("Error"), MessageBoxButtons.OK, MessageBoxIcon.Error);
                            this.ViewInstance.Close();
                            return;
                        }
                    }

                    AIec103FileByDotNet fileWrapper = (AIec103FileByDotNet)driverManager.GetFileWrapper(fileProxy.Path, null, FileFolderEnum.HD_IDX_Concrete, true);

                    // An empty language leaves the wrapper's own language untouched.
                    if (!String.IsNullOrEmpty(language))
                    {
                        fileWrapper.SetLanguage(language);
                    }

                    this.FileWrapper = fileWrapper;
                }
            }
        }
        #endregion

        public void ShowPropertiesDialog(TreeNodeAdv node)
        {
            // Only opens for a node whose Tag is a SettingsDocumentBaseItem whose own Tag is an
            // ISettingElement; any other node is ignored.
            if (node == null)
            {
                return;
            }

            SettingsDocumentBaseItem baseItem = node.Tag as SettingsDocumentBaseItem;

            if (baseItem == null)
            {
                return;
            }

            if (!(baseItem.Tag is ISettingElement))
            {
                return;
            }

            using (DialogProperties dialog = new DialogProperties(baseItem))
            {
                dialog.ShowDialog();
            }
        }

        /// <summary>
        /// Designs the version.
        /// </summary>
        public override void DesignVersion()
        {
            using (DialogDesignVersion dialog = new DialogDesignVersion(this.FileWrapper))
            {
                dialog.ShowDialog();
                // Refreshes the view after the dialog closes, whatever the user chose.
                this.RefreshViewInstance();
            }
        }

        /// <summary>
        /// Gets a particular setting from the current model
        /// from its record number.
        /// Returns null if the setting does not exist.
        /// </summary>
        /// <param name="recordNumber">The record number.</param>
        /// <returns></returns>
        public ISetting GetSettingFromModel(int recordNumber)
        {
            // Takes the first item, in AllSettingsFromModel order, whose Tag is an IEC 103 setting
            // with this record number; other Tag types never match, and with duplicate record
            // numbers the later ones are never returned.
            SettingsDocumentItem baseItem =
                 this.AllSettingsFromModel.Where(baseItemT =>
                 {
                     IEC103DotNetDriver.File.Iec103.AIec103Setting iec103Setting = baseItemT.Tag as IEC103DotNetDriver.File.Iec103.AIec103Setting;

                     if (iec103Setting != null && iec103Setting.RecordNumber == recordNumber) return true;

                     return false; ;
                 }
                 ).FirstOrDefault();

            if (baseItem != null)
            {
                IEC103DotNetDriver.File.Iec103.AIec103Setting setting = baseItem.Tag as IEC103DotNetDriver.File.Iec103.AIec103Setting;

                if (setting != null && setting.RecordNumber == recordNumber)
                {
                    return setting;
                }
            }
            return null;
        }

        public override void EditSettingItem(SettingsDocumentItem settingItem, ref SettingsDocumentEditor.RefreshViewType whichRefreshRequired)
        {
            // The base edit decides which refresh is needed; the PSL document is updated only when
            // some refresh is needed and the PSL document is already loaded.
            base.EditSettingItem(settingItem, ref whichRefreshRequired);
            if (whichRefreshRequired != SettingsDocumentEditor.RefreshViewType.None && this.mPSLDocument.IsLoaded)
            {
                this.mPSLDocument.UpdateItem(settingItem, true);
            }
        }
        #endregion
    }
}
