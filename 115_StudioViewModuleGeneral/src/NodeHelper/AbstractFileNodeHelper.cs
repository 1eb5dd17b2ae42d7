/*
 * Builds and updates the right-click menu and toolbar for file nodes in a tree list view, binding
 * each menu item to a named command through CommandManager. BulidContextMenu and BuildToolBar
 * create the items, place them, call the base and then remove the explore and paste entries.
 * OnChangeLanguage re-reads the item texts, and CreateTLVElement wraps a data file in a
 * FileTLVElement that shares this helper's single menu and toolbar. On each selection,
 * OnSelectionChanged rebuilds the "open with" submenu and then sets every item's availability from
 * folder type, protocol, device and the pending compare selection. The item fields stay null until
 * the build methods have run, and OnChangeLanguage and OnSelectionChanged dereference them.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Linq;
using Melrovex.Globalization;
using Studio.Data.Facade;
using Studio.Data.Facade.FilesManagement;
using Studio.Data.Library;
using Studio.Data.Library.Device;
using Studio.Data.Model;
using Studio.Data.Model.Configuration;
using Studio.Infrastructure;
using Studio.MsgBox;
using Studio.Security;
using Studio.View.Module.Document.SettingsDocumentContext;
using Studio.View.Module.General.TLV.Elements.File;
using Studio.View.Module.Security;

namespace Studio.View.Module.General.NodeHelper
{
    /// <summary>
    /// Node helper for elements whose type id names DataFile. One instance owns one set of menu
    /// items, which every element it creates shows, so availability is recomputed on each selection
    /// instead of being stored per element.
    /// </summary>
    public class AbstractFileNodeHelper : AbstractEditableNodeHelper
    {
        private System.Windows.Forms.ToolStripMenuItem mOpenTSMI;
        /// <summary>
        /// Bound to NodeOpen but never added to NodeContextMenu. CreateTLVElement hands it to each
        /// file element as its default context item unless the file sits in a user data folder.
        /// </summary>
        private System.Windows.Forms.ToolStripMenuItem mOpenDfltTSMI;
        private System.Windows.Forms.ToolStripMenuItem mOpenInSelectedLanguageTSMI;
        /// <summary>
        /// Its drop-down is thrown away and rebuilt by PrepareOpenWithMenu on each selection, so no
        /// submenu entries are created in BulidContextMenu.
        /// </summary>
        private System.Windows.Forms.ToolStripMenuItem mOpenWithTSMI;
        private System.Windows.Forms.ToolStripMenuItem mUploadMenuTSMI;
        private System.Windows.Forms.ToolStripMenuItem mSendEProTSMI;
        private System.Windows.Forms.ToolStripMenuItem mOpenInRegionalLanguageTSMI;
        private System.Windows.Forms.ToolStripMenuItem mOpenInReferenceLanguageTSMI;
        private System.Windows.Forms.ToolStripMenuItem mExportCAPETSMI;
        private System.Windows.Forms.ToolStripMenuItem mImportCAPETSMI;
        private System.Windows.Forms.ToolStripSeparator mExportImportSeperator;
        private System.Windows.Forms.ToolStripMenuItem mSaveInPrintFileTSMI;
        private System.Windows.Forms.ToolStripMenuItem mSaveInPrintFileWithUserNotesTSMI;
        private System.Windows.Forms.ToolStripMenuItem mExportSclFileTSMI;
        private System.Windows.Forms.ToolStripMenuItem mExportSclEd2FileTSMI;
        private System.Windows.Forms.ToolStripMenuItem mVerifyIcdTemplateTSMI;
        private System.Windows.Forms.ToolStripMenuItem mVerifyCidTSMI;
        private System.Windows.Forms.ToolStripMenuItem mIec103ExportICDTSMI;
        private System.Windows.Forms.ToolStripMenuItem mIec103ConvertSettingsFileTSMI;
        private System.Windows.Forms.ToolStripMenuItem mIec103ImportMCLTSMI;
        /// <summary>
        /// Created and bound like the others, but OnSelectionChanged sets it unavailable for every
        /// compatible selection.
        /// </summary>
        private System.Windows.Forms.ToolStripMenuItem mIec103CyclicReadOutTSMI;
        private System.Windows.Forms.ToolStripMenuItem mModbusConvertSettingsFileTSMI;
        private System.Windows.Forms.ToolStripMenuItem mCourierConvertSettingsFileTSMI;
        private System.Windows.Forms.ToolStripSeparator mOpenSeparator;
        private System.Windows.Forms.ToolStripSeparator mSendSeparator;
        private System.Windows.Forms.ToolStripMenuItem mCompareSettingsToTSMI;
        private System.Windows.Forms.ToolStripMenuItem mCompareSettingsToReselectTSMI;
        private System.Windows.Forms.ToolStripMenuItem mCompareSettingsTSMI;
        private System.Windows.Forms.ToolStripMenuItem mCompareSettingsWithExternalTSMI;
        private System.Windows.Forms.ToolStripMenuItem mCompareDnpToTSMI;
        private System.Windows.Forms.ToolStripMenuItem mCompareDnpToReselectTSMI;
        private System.Windows.Forms.ToolStripMenuItem mCompareDnpsTSMI;
        private System.Windows.Forms.ToolStripMenuItem mCompareDnpWithExternalTSMI;
        private System.Windows.Forms.ToolStripMenuItem mConvertDnpFileTSMI;
        private System.Windows.Forms.ToolStripSeparator mCompareSeparator;
        private System.Windows.Forms.ToolStripMenuItem mDisturbancesSaveAsTSMI;
        /// <summary>
        /// Created in BuildToolBar rather than BulidContextMenu, yet OnChangeLanguage and
        /// OnSelectionChanged both use it, so both build methods must have run first.
        /// </summary>
        private System.Windows.Forms.ToolStripButton mOpenTSB;
        private System.Windows.Forms.ToolStripMenuItem mConvertToBinaryTSMI;
        private System.Windows.Forms.ToolStripMenuItem mConvertBTCtoBinaryFileTSMI;
        private System.Windows.Forms.ToolStripMenuItem mSetAsDefaultTSMI;
        /// <summary>
        /// Bound to the SystemOpenWith command. In user data folders it is the only open entry
        /// shown, and elsewhere it is shown only for IEC103 text files in a settings folder.
        /// </summary>
        private System.Windows.Forms.ToolStripMenuItem mSystemOpenWithTSMI;

        //-----------------------------------------------------------------
        public AbstractFileNodeHelper()
        {
        }

        //-----------------------------------------------------------------
        protected override void BulidContextMenu()
        {
            // Every item is instantiated before the AddRange and the command bindings below,
            // because both dereference these fields. The order of the array passed to AddRange
            // sets the order in which the entries appear.
            mOpenTSMI = new System.Windows.Forms.ToolStripMenuItem();
            mOpenDfltTSMI = new System.Windows.Forms.ToolStripMenuItem();
            mOpenInSelectedLanguageTSMI = new System.Windows.Forms.ToolStripMenuItem();
            mOpenInRegionalLanguageTSMI = new System.Windows.Forms.ToolStripMenuItem();
            mOpenInReferenceLanguageTSMI = new System.Windows.Forms.ToolStripMenuItem();
            mOpenWithTSMI = new System.Windows.Forms.ToolStripMenuItem();
            mUploadMenuTSMI = new System.Windows.Forms.ToolStripMenuItem();
            mSendEProTSMI = new System.Windows.Forms.ToolStripMenuItem();
            mExportSclFileTSMI = new System.Windows.Forms.ToolStripMenuItem();
            mExportSclEd2FileTSMI = new System.Windows.Forms.ToolStripMenuItem();
            mVerifyIcdTemplateTSMI = new System.Windows.Forms.ToolStripMenuItem();
            mVerifyCidTSMI = new System.Windows.Forms.ToolStripMenuItem();
            mIec103ExportICDTSMI = new System.Windows.Forms.ToolStripMenuItem();
            mIec103ConvertSettingsFileTSMI = new System.Windows.Forms.ToolStripMenuItem();
            mModbusConvertSettingsFileTSMI = new System.Windows.Forms.ToolStripMenuItem();
            mCourierConvertSettingsFileTSMI = new System.Windows.Forms.ToolStripMenuItem();
            mIec103ImportMCLTSMI = new System.Windows.Forms.ToolStripMenuItem();
            mIec103CyclicReadOutTSMI = new System.Windows.Forms.ToolStripMenuItem();
            mExportCAPETSMI = new System.Windows.Forms.ToolStripMenuItem();
            mImportCAPETSMI = new System.Windows.Forms.ToolStripMenuItem();
            mExportImportSeperator = new System.Windows.Forms.ToolStripSeparator();
            mCompareSettingsToTSMI = new System.Windows.Forms.ToolStripMenuItem();
            mCompareSettingsToReselectTSMI = new System.Windows.Forms.ToolStripMenuItem();
            mCompareSettingsTSMI = new System.Windows.Forms.ToolStripMenuItem();
            mCompareSettingsWithExternalTSMI = new System.Windows.Forms.ToolStripMenuItem();
            mCompareDnpToTSMI = new System.Windows.Forms.ToolStripMenuItem();
            mCompareDnpToReselectTSMI = new System.Windows.Forms.ToolStripMenuItem();
            mCompareDnpsTSMI = new System.Windows.Forms.ToolStripMenuItem();
            mCompareDnpWithExternalTSMI = new System.Windows.Forms.ToolStripMenuItem();
            mConvertDnpFileTSMI = new System.Windows.Forms.ToolStripMenuItem();
            mCompareSeparator = new System.Windows.Forms.ToolStripSeparator();
            // mOpenSeparator and mCompareSeparator have no fixed visibility; OnSelectionChanged
            // shows each one only when at least one item in its group is available.
            mOpenSeparator = new System.Windows.Forms.ToolStripSeparator();
            mSendSeparator = new System.Windows.Forms.ToolStripSeparator();
            mDisturbancesSaveAsTSMI = new System.Windows.Forms.ToolStripMenuItem();
            mSaveInPrintFileTSMI = new System.Windows.Forms.ToolStripMenuItem();
            mSaveInPrintFileWithUserNotesTSMI = new System.Windows.Forms.ToolStripMenuItem();
            mConvertToBinaryTSMI = new System.Windows.Forms.ToolStripMenuItem();
            mConvertBTCtoBinaryFileTSMI = new System.Windows.Forms.ToolStripMenuItem();
            mSetAsDefaultTSMI = new System.Windows.Forms.ToolStripMenuItem();
            mSystemOpenWithTSMI = new System.Windows.Forms.ToolStripMenuItem();

            //Initialize the right click Menu
            NodeContextMenu.Items.AddRange(new System.Windows.Forms.ToolStripItem[]{
                mOpenTSMI,//index=0
                mSystemOpenWithTSMI,
                mOpenInSelectedLanguageTSMI,
                mOpenInRegionalLanguageTSMI,
                mOpenInReferenceLanguageTSMI,
                mOpenWithTSMI,
                mUploadMenuTSMI,
                mSendEProTSMI,
                mExportSclFileTSMI,
                mExportSclEd2FileTSMI,
                mVerifyIcdTemplateTSMI,
                mVerifyCidTSMI,
                mIec103ExportICDTSMI,
                mIec103ConvertSettingsFileTSMI,
                mModbusConvertSettingsFileTSMI,
                mCourierConvertSettingsFileTSMI,
                mIec103ImportMCLTSMI,
                mIec103CyclicReadOutTSMI,

                mDisturbancesSaveAsTSMI,
                mSaveInPrintFileTSMI,
                mSaveInPrintFileWithUserNotesTSMI,
                mExportImportSeperator,
                mExportCAPETSMI,
                mImportCAPETSMI,
                mOpenSeparator,
                mCompareSettingsToTSMI,
                mCompareSettingsToReselectTSMI,
                mCompareSettingsTSMI,
                mCompareSettingsWithExternalTSMI,

                mCompareDnpToTSMI,
                mCompareDnpToReselectTSMI,
                mCompareDnpsTSMI,
                mCompareDnpWithExternalTSMI,
                mConvertDnpFileTSMI,
                mCompareSeparator,
                mConvertToBinaryTSMI,
                mConvertBTCtoBinaryFileTSMI,
                mSetAsDefaultTSMI});


            // Images, names and texts are set after the items are already in the menu. Any text
            // set here must also be re-read in OnChangeLanguage, or it keeps the old language
            // after a switch.
            mSaveInPrintFileTSMI.Image = Studio.View.Module.General.Properties.Resources.saveHS;
            mSaveInPrintFileTSMI.Name = "mSaveInPrintFileTSMI";
            mSaveInPrintFileTSMI.Text = LanguageResources.GetString("SaveInPrintFile");//Save In Print File
            mSaveInPrintFileWithUserNotesTSMI.Image = Studio.View.Module.General.Properties.Resources.saveHS;
            mSaveInPrintFileWithUserNotesTSMI.Name = "mSaveInPrintFileWithUserNotesTSMI";
            mSaveInPrintFileWithUserNotesTSMI.Text = LanguageResources.GetString("SaveInPrintFileWithUserNotes");//Save In Print File With User Notes

            mDisturbancesSaveAsTSMI.Image = Studio.View.Module.General.Properties.Resources.saveHS;
            mDisturbancesSaveAsTSMI.Name = "mDisturbancesSaveAsTSMI";
            // The label is the localized "SaveAs" string, a space, and the literal "IEEE",
            // formatted with LanguageResources.CultureInformation; if the resource gives "Save
            // as", the item reads "Save as IEEE".
            mDisturbancesSaveAsTSMI.Text = string.Format(LanguageResources.CultureInformation, "{0} {1}", LanguageResources.GetString("SaveAs"), "IEEE");//Save as IEEE format

            mOpenTSMI.Image = Studio.View.Module.General.Properties.Resources.EditTableHS;
            mOpenTSMI.Name = "mOpenTSMI";
            mOpenTSMI.Text = LanguageResources.GetString("Open");
            mOpenInSelectedLanguageTSMI.Image = Studio.View.Module.General.Properties.Resources.EditTableHS;
            mOpenInSelectedLanguageTSMI.Name = "mOpenInSelectedLanguageTSMI";
            mOpenInSelectedLanguageTSMI.Text = LanguageResources.GetString("OpenInOtherLanguage");
            mOpenInRegionalLanguageTSMI.Image = Studio.View.Module.General.Properties.Resources.EditTableHS;
            mOpenInRegionalLanguageTSMI.Name = "mOpenInRegionalLanguageTSMI";
            mOpenInRegionalLanguageTSMI.Text = LanguageResources.GetString("OpenInRegionalLanguage");
            mOpenInReferenceLanguageTSMI.Image = Studio.View.Module.General.Properties.Resources.EditTableHS;
            mOpenInReferenceLanguageTSMI.Name = "mOpenInReferenceLanguageTSMI";
            mOpenInReferenceLanguageTSMI.Text = LanguageResources.GetString("OpenInReferenceLanguage");
            // This item has no image, unlike the other open entries, and holds the per-selection
            // submenu filled in by PrepareOpenWithMenu.
            mOpenWithTSMI.Name = "mOpenWithTSMI";
            mOpenWithTSMI.Text = LanguageResources.GetString("OpenWith");

            // Its text is the same "Open" string as mOpenTSMI. OnSelectionChanged never shows both
            // for a user data folder, so that folder still presents a single Open entry.
            mSystemOpenWithTSMI.Name = "mOpenWithTSMI";
            mSystemOpenWithTSMI.Text = LanguageResources.GetString("Open");


            // The settings compare items work in stages. "To" and "Reselect" share the
            // "CompareSelectFirstFile" text, and OnSelectionChanged shows only one of them,
            // depending on whether a first file is already stored in the context elements.
            mCompareSettingsTSMI.Image = Studio.View.Module.General.Properties.Resources.ConflictHS;
            mCompareSettingsTSMI.Name = "mCompareSettingsTSMI";
            mCompareSettingsTSMI.Text = LanguageResources.GetString("CompareSelectSecondFile");
            mCompareSettingsToReselectTSMI.Image = Studio.View.Module.General.Properties.Resources.compareversionsHS;
            mCompareSettingsToReselectTSMI.Name = "mCompareSettingsToReselectTSMI";
            mCompareSettingsToReselectTSMI.Text = LanguageResources.GetString("CompareSelectFirstFile");
            mCompareSettingsToTSMI.Image = Studio.View.Module.General.Properties.Resources.compareversionsHS;
            mCompareSettingsToTSMI.Name = "mCompareSettingsToTSMI";
            mCompareSettingsToTSMI.Text = LanguageResources.GetString("CompareSelectFirstFile");
            mCompareSettingsWithExternalTSMI.Image = Studio.View.Module.General.Properties.Resources.ConflictHS;
            mCompareSettingsWithExternalTSMI.Name = "mCompareSettingsWithExternalTSMI";
            mCompareSettingsWithExternalTSMI.Text = string.Format(LanguageResources.CultureInformation, "{0}...", LanguageResources.GetString("CompareWithExternalFile"));

            // The DNP compare items repeat the same staged scheme as the settings ones, keyed on
            // ToCompareDnpContextElement instead of ToCompareSettingsContextElement.
            mCompareDnpsTSMI.Image = Studio.View.Module.General.Properties.Resources.ConflictHS;
            mCompareDnpsTSMI.Name = "mCompareDnpsTSMI";
            mCompareDnpsTSMI.Text = LanguageResources.GetString("CompareSelectSecondFile");
            mCompareDnpToReselectTSMI.Image = Studio.View.Module.General.Properties.Resources.compareversionsHS;
            mCompareDnpToReselectTSMI.Name = "mCompareDnpToReselectTSMI";
            mCompareDnpToReselectTSMI.Text = LanguageResources.GetString("CompareSelectFirstFile");
            mCompareDnpToTSMI.Image = Studio.View.Module.General.Properties.Resources.compareversionsHS;
            mCompareDnpToTSMI.Name = "mCompareDnpToTSMI";
            mCompareDnpToTSMI.Text = LanguageResources.GetString("CompareSelectFirstFile");
            mCompareDnpWithExternalTSMI.Image = Studio.View.Module.General.Properties.Resources.ConflictHS;
            mCompareDnpWithExternalTSMI.Name = "mCompareDnpWithExternalTSMI";
            mCompareDnpWithExternalTSMI.Text = string.Format(LanguageResources.CultureInformation, "{0}...", LanguageResources.GetString("CompareWithExternalFile"));

            // Only a text is set here, with no name or image. The "..." is appended after lookup,
            // so the resource string itself carries no ellipsis.
            mConvertDnpFileTSMI.Text = LanguageResources.GetString("ConvertFile")+"...";

            // Both send items use the same "Send" text. They cannot appear together, because one
            // requires the system settings folder type and the other the settings folder type.
            mUploadMenuTSMI.Image = Studio.View.Module.General.Properties.Resources.UploadHS;
            mUploadMenuTSMI.Name = "mUploadMenuTSMI";
            mUploadMenuTSMI.Text = LanguageResources.GetString("Send");

            mSendEProTSMI.Image = Studio.View.Module.General.Properties.Resources.UploadHS;
            mSendEProTSMI.Name = "mSendEProTSMI";
            mSendEProTSMI.Text = LanguageResources.GetString("Send");

            // Export and Import get a literal "..." appended to the localized word, for example
            // "Export...".
            mExportCAPETSMI.Name = "mExportCAPETSMI";
            mExportCAPETSMI.Text = LanguageResources.GetString("Export") + "...";
            mImportCAPETSMI.Name = "mImportCAPETSMI";
            mImportCAPETSMI.Text = LanguageResources.GetString("Import") + "...";

            // Both SCL export items read "ExportSclFile". OnSelectionChanged separates them by
            // folder type: the ICD folder for this one and the SCD folder for the Ed2 item.
            mExportSclFileTSMI.Name = "mExportSclFileTSMI";
            mExportSclFileTSMI.Text = LanguageResources.GetString("ExportSclFile"); ;
            // The verify-template item is labelled with the "ConvertMCLFile" resource plus "...",
            // not with a "Verify" string.
            mVerifyIcdTemplateTSMI.Name = "mVerifyTemplateTSMI";
            mVerifyIcdTemplateTSMI.Text = LanguageResources.GetString("ConvertMCLFile") + "...";
            mExportSclEd2FileTSMI.Name = "mExportSclEd2FileTSMI";
            mExportSclEd2FileTSMI.Text = LanguageResources.GetString("ExportSclFile"); ;
            mVerifyCidTSMI.Name = "mVerifyCidTSMI";
            mVerifyCidTSMI.Text = LanguageResources.GetString("Verify");

            mIec103ExportICDTSMI.Name = "mIec103ExportICDTSMI";
            mIec103ExportICDTSMI.Text = LanguageResources.GetString("ExportICD");
            mIec103ImportMCLTSMI.Name = "mIec103ImportMCLTSMI";
            // Unlike most labels, this one is formatted without
            // LanguageResources.CultureInformation. With only a string argument and a literal
            // suffix, the output is the same either way.
            mIec103ImportMCLTSMI.Text = string.Format("{0}...", LanguageResources.GetString("MCLImport"));
            mIec103CyclicReadOutTSMI.Name = "mIec103CyclicReadOutTSMI";
            mIec103CyclicReadOutTSMI.Text = LanguageResources.GetString("CyclicReadout");
            mIec103ConvertSettingsFileTSMI.Name = "mIec103ConvertSettingsFileTSMI";
            mIec103ConvertSettingsFileTSMI.Text = string.Format(LanguageResources.CultureInformation, "{0}...", LanguageResources.GetString("ConvertSettingsFile"));

            // Copies the IEC103 label, so this line must stay after the IEC103 text is assigned;
            // moving it earlier would copy an empty text.
            mModbusConvertSettingsFileTSMI.Name = "mModbusConvertSettingsFileTSMI";
            mModbusConvertSettingsFileTSMI.Text = mIec103ConvertSettingsFileTSMI.Text;

            mCourierConvertSettingsFileTSMI.Name = "mCourierConvertSettingsFileTSMI";
            mCourierConvertSettingsFileTSMI.Text = mIec103ConvertSettingsFileTSMI.Text;

            // Both binary conversion items share one label. OnSelectionChanged shows at most one
            // of them per file: BT files get the first and HEX files get the BTC one.
            mConvertToBinaryTSMI.Name = "mConvertToBinaryTSMI";
            mConvertToBinaryTSMI.Text = string.Format("{0}...", LanguageResources.GetString("ConvertToBinaryFile"));//Convert Settings file to Binary  
            mConvertBTCtoBinaryFileTSMI.Name = "mConvertBTCToBinaryTSMI";
            mConvertBTCtoBinaryFileTSMI.Text = string.Format("{0}...", LanguageResources.GetString("ConvertToBinaryFile"));//Convert Settings file to Binary

            mSetAsDefaultTSMI.Image = global::Studio.View.Module.General.Properties.Resources.PushpinHS;
            mSetAsDefaultTSMI.Name = "mSetAsDefaultTSMI";
            mSetAsDefaultTSMI.Text = LanguageResources.GetString("SetAsDefault");

            // Each item becomes an invoker of a command looked up by name, so clicking it runs
            // that command. NodeOpen gets three invokers: this item, the hidden default item, and
            // the toolbar button added in BuildToolBar. Dispose holds the matching InvokerRemove
            // calls.
            CommandManager.GetCommand("NodeOpen").InvokerAdd(mOpenTSMI);
            CommandManager.GetCommand("NodeOpen").InvokerAdd(mOpenDfltTSMI);
            CommandManager.GetCommand("OpenSettingsFileInSelectedLanguage").InvokerAdd(mOpenInSelectedLanguageTSMI);
            CommandManager.GetCommand("OpenSettingsFileInReferenceLanguage").InvokerAdd(mOpenInReferenceLanguageTSMI);
            CommandManager.GetCommand("OpenSettingsFileInRegionalLanguage").InvokerAdd(mOpenInRegionalLanguageTSMI);
            CommandManager.GetCommand("CompareSettingsFileReselect").InvokerAdd(mCompareSettingsToReselectTSMI);
            CommandManager.GetCommand("CompareSettingsFileTo").InvokerAdd(mCompareSettingsToTSMI);
            CommandManager.GetCommand("CompareSettingsFiles").InvokerAdd(mCompareSettingsTSMI);
            CommandManager.GetCommand("CompareSettingsFileWithExternal").InvokerAdd(mCompareSettingsWithExternalTSMI);


            CommandManager.GetCommand("CompareDnpFileReselect").InvokerAdd(mCompareDnpToReselectTSMI);
            CommandManager.GetCommand("CompareDnpFileTo").InvokerAdd(mCompareDnpToTSMI);
            CommandManager.GetCommand("CompareDnpFiles").InvokerAdd(mCompareDnpsTSMI);
            CommandManager.GetCommand("CompareDnpFileWithExternal").InvokerAdd(mCompareDnpWithExternalTSMI);
            CommandManager.GetCommand("ConvertDnpFile").InvokerAdd(mConvertDnpFileTSMI);
            CommandManager.GetCommand("FileUploadMenu").InvokerAdd(mUploadMenuTSMI);
            CommandManager.GetCommand("FileUploadEPro").InvokerAdd(mSendEProTSMI);
            CommandManager.GetCommand("SettingsFileExport").InvokerAdd(mExportCAPETSMI);
            CommandManager.GetCommand("SettingsFileImport").InvokerAdd(mImportCAPETSMI);

            CommandManager.GetCommand("ExportSclFile").InvokerAdd(mExportSclFileTSMI);
            CommandManager.GetCommand("ExportSclEd2File").InvokerAdd(mExportSclEd2FileTSMI);
            CommandManager.GetCommand("VerifyIcdTemplate").InvokerAdd(mVerifyIcdTemplateTSMI);
            CommandManager.GetCommand("VerifyCid").InvokerAdd(mVerifyCidTSMI);

            CommandManager.GetCommand("FileExportICD").InvokerAdd(mIec103ExportICDTSMI);
            CommandManager.GetCommand("FileIec103ConvertSettingsFile").InvokerAdd(mIec103ConvertSettingsFileTSMI);
            CommandManager.GetCommand("FileModbusConvertSettingsFile").InvokerAdd(mModbusConvertSettingsFileTSMI);
            CommandManager.GetCommand("FileCourierConvertSettingsFile").InvokerAdd(mCourierConvertSettingsFileTSMI);
            CommandManager.GetCommand("FileImportMCL").InvokerAdd(mIec103ImportMCLTSMI);
            CommandManager.GetCommand("CyclicReadOut").InvokerAdd(mIec103CyclicReadOutTSMI);
            CommandManager.GetCommand("FileDisturbancesSaveAs").InvokerAdd(mDisturbancesSaveAsTSMI);
            CommandManager.GetCommand("FileSaveInPrintFile").InvokerAdd(mSaveInPrintFileTSMI);
            CommandManager.GetCommand("FileSaveInPrintFileWithUserNotes").InvokerAdd(mSaveInPrintFileWithUserNotesTSMI);

            CommandManager.GetCommand("BTCConvertToBinaryFile").InvokerAdd(mConvertToBinaryTSMI);
            CommandManager.GetCommand("BTCConvertBTCToBinaryFile").InvokerAdd(mConvertBTCtoBinaryFileTSMI);
            CommandManager.GetCommand("NodeSetDefaultFile").InvokerAdd(mSetAsDefaultTSMI);

            CommandManager.GetCommand("SystemOpenWith").InvokerAdd(mSystemOpenWithTSMI);

            // The base runs after this class's items are in place, so the file-specific entries
            // come first. The explore and paste entries supplied by the base are then removed, so
            // file nodes show neither.
            base.BulidContextMenu();
            NodeContextMenu.Items.Remove(mExploreTSMI);
            NodeContextMenu.Items.Remove(mPasteTSMI);
        }

        //-----------------------------------------------------------------
        protected override void BuildToolBar()
        {
            // The delete, cut and copy buttons are fields of the base class but are created here
            // before base.BuildToolBar. This method adds only the open button to the strip itself.
            mOpenTSB = new System.Windows.Forms.ToolStripButton();
            mDeleteTSB = new System.Windows.Forms.ToolStripButton();
            mCutTSB = new System.Windows.Forms.ToolStripButton();
            mCopyTSB = new System.Windows.Forms.ToolStripButton();

            //Initialize the top tool strip
            NodeToolStrip.Items.AddRange(new System.Windows.Forms.ToolStripItem[]{
                mOpenTSB
            });
            mOpenTSB.Name = "mOpenTSB";
            mOpenTSB.Text = LanguageResources.GetString("Open");
            mOpenTSB.Image = global::Studio.View.Module.General.Properties.Resources.EditTableHS;
            // Black pixels of the image are drawn transparent. The image-only style hides the text
            // on the button, which a ToolStripButton then shows as its tooltip by default.
            mOpenTSB.ImageTransparentColor = System.Drawing.Color.Black;
            mOpenTSB.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            CommandManager.GetCommand("NodeOpen").InvokerAdd(mOpenTSB);
            base.BuildToolBar();
            // As with the context menu, the base's explore and paste buttons are removed only
            // after the base has built the strip.
            NodeToolStrip.Items.Remove(mExploreTSB);
            NodeToolStrip.Items.Remove(mPasteTSB);
        }

        //-----------------------------------------------------------------
        protected override void OnChangeLanguage()
        {
            // The base texts are refreshed first, so that assignments below, such as the "Rename"
            // text for the inherited edit button, replace whatever the base sets.
            base.OnChangeLanguage();
            mSaveInPrintFileTSMI.Text = LanguageResources.GetString("SaveInPrintFile");//Save In Print File
            mSaveInPrintFileWithUserNotesTSMI.Text = LanguageResources.GetString("SaveInPrintFileWithUserNotes");//Save In Print File With User Notes

            mDisturbancesSaveAsTSMI.Text = string.Format(LanguageResources.CultureInformation, "{0} {1}", LanguageResources.GetString("SaveAs"), "IEEE");//Save as IEEE format

            mOpenTSMI.Text = LanguageResources.GetString("Open");
            mOpenInSelectedLanguageTSMI.Text = LanguageResources.GetString("OpenInOtherLanguage");
            mOpenWithTSMI.Text = LanguageResources.GetString("OpenWith");

            mSystemOpenWithTSMI.Text = LanguageResources.GetString("Open");

            mOpenTSB.Text = LanguageResources.GetString("Open");
            mEditTSB.Text = LanguageResources.GetString("Rename");
            mCompareSettingsTSMI.Text = LanguageResources.GetString("CompareSelectSecondFile");
            mCompareSettingsToReselectTSMI.Text = LanguageResources.GetString("CompareSelectFirstFile");
            mCompareSettingsToTSMI.Text = LanguageResources.GetString("CompareSelectFirstFile");

            mCompareSettingsWithExternalTSMI.Text = string.Format(LanguageResources.CultureInformation, "{0}...", LanguageResources.GetString("CompareWithExternalFile"));

            mCompareDnpsTSMI.Text = LanguageResources.GetString("CompareSelectSecondFile");
            mCompareDnpToReselectTSMI.Text = LanguageResources.GetString("CompareSelectFirstFile");
            mCompareDnpToTSMI.Text = LanguageResources.GetString("CompareSelectFirstFile");

            mCompareDnpWithExternalTSMI.Text = string.Format(LanguageResources.CultureInformation, "{0}...", LanguageResources.GetString("CompareWithExternalFile"));

            mConvertDnpFileTSMI.Text = LanguageResources.GetString("ConvertFile")+"...";

            mUploadMenuTSMI.Text = LanguageResources.GetString("Send");

            mSendEProTSMI.Text = LanguageResources.GetString("Send");


            mExportCAPETSMI.Text = LanguageResources.GetString("Export") + "...";
            // Produces the same "Import..." text as the concatenation used in BulidContextMenu.
            mImportCAPETSMI.Text = string.Format("{0}...", LanguageResources.GetString("Import"));

            // Both SCL export items are reset to the same "ExportSclFile" text, matching their
            // shared label at build time.
            mExportSclFileTSMI.Text = LanguageResources.GetString("ExportSclFile"); ;
            mExportSclEd2FileTSMI.Text = LanguageResources.GetString("ExportSclFile"); ;
            mVerifyIcdTemplateTSMI.Text = LanguageResources.GetString("ConvertMCLFile") + "...";
            mVerifyCidTSMI.Text = LanguageResources.GetString("Verify"); ;

            mIec103ExportICDTSMI.Text = LanguageResources.GetString("ExportICD");
            mIec103ImportMCLTSMI.Text = string.Format("{0}...", LanguageResources.GetString("MCLImport"));
            mIec103CyclicReadOutTSMI.Text = LanguageResources.GetString("CyclicReadout");
            mIec103ConvertSettingsFileTSMI.Text = LanguageResources.GetString("ConvertSettingsFile");

            mModbusConvertSettingsFileTSMI.Text = LanguageResources.GetString("ConvertSettingsFile");

            mCourierConvertSettingsFileTSMI.Text = LanguageResources.GetString("ConvertSettingsFile");

            // The regional and reference language items are refreshed here even though the
            // selected-language item above them is handled separately; all three texts come from
            // distinct resources.
            mOpenInRegionalLanguageTSMI.Text = LanguageResources.GetString("OpenInRegionalLanguage");
            mOpenInReferenceLanguageTSMI.Text = LanguageResources.GetString("OpenInReferenceLanguage");

            mConvertToBinaryTSMI.Text = string.Format("{0}...", LanguageResources.GetString("ConvertToBinaryFile"));//Convert Settings file to Binary                
            mConvertBTCtoBinaryFileTSMI.Text = string.Format("{0}...", LanguageResources.GetString("ConvertToBinaryFile"));//Convert Bta file to Binary

            mSetAsDefaultTSMI.Text = LanguageResources.GetString("SetAsDefault");
        }

        //---------------------------------------------------------------------
        /// <summary>
        /// Gets the compatible type supported by the helper.
        /// </summary>
        public override string CompatibleType
        {
            // Type.ToString returns the namespace-qualified name of DataFile, and IsCompatible
            // compares element type ids against it.
            get { return typeof(DataFile).ToString(); }
        }

        //-----------------------------------------------------------------
        public override bool IsCompatible(IElement element)
        {
            // A null element is rejected. Otherwise the type id must equal the DataFile name
            // exactly or begin with that name followed by a comma. For example, "N.DataFile,extra"
            // matches, while "N.DataFileFolder" does not, because no comma follows the name.
            return (element != null && (element.TypeId.Equals(CompatibleType) || element.TypeId.StartsWith(string.Format("{0},", CompatibleType))));
        }

        //-----------------------------------------------------------------
        public override Studio.View.Module.General.TLV.TLVElement CreateTLVElement(IElement element)
        {
            // The cast to DataFile may fail even when the proxy is usable; the null checks below
            // then fall back to the default open item.
            DataFile dataFile = element as DataFile;
            AbstractFileProxy proxy = DataFacade.CreateProxy(element) as AbstractFileProxy;

            // If the facade gives no AbstractFileProxy for the element, no list element is created
            // and null is returned.
            if (proxy != null)
            {
                FileTLVElement fileTLVElem = new FileTLVElement(proxy);
                // The element receives the helper's own menu and toolbar instances, not copies, so
                // every file element shares the items whose state OnSelectionChanged sets.
                fileTLVElem.Menu = NodeContextMenu;
                fileTLVElem.Toolbar = NodeToolStrip;
                
                if (dataFile != null && dataFile.Parent != null && dataFile.Parent is DataFileFolder)
                {
                    // Files directly under a user data folder default to the system open item, and
                    // any other file defaults to the hidden NodeOpen item. The check uses only the
                    // immediate parent, whereas OnSelectionChanged uses the first DataFileFolder
                    // ancestor.
                    fileTLVElem.DefaultContextMenuItem = ((dataFile.Parent as DataFileFolder).IsUserDataFolder) ? mSystemOpenWithTSMI : mOpenDfltTSMI;
                }
                else
                {
                    fileTLVElem.DefaultContextMenuItem = mOpenDfltTSMI;
                }
                
                // The element is refreshed before it is returned, after menu, toolbar and default
                // item are assigned, so the first refresh already sees them.
                fileTLVElem.Refresh();
                return fileTLVElem;
            }
            else
            {
                return null;
            }
        }

        //-----------------------------------------------------------------
        /// <summary>
        /// Prepares the openwith menu list.
        /// </summary>
        private void PrepareOpenWithMenu(IElementProxy proxy)
        {
            // Rebuilds the "open with" submenu for the given proxy. Entries come in three groups:
            // internal editors, external editors of the file itself, and external editors of
            // existing related files. A separator goes between adjacent groups.
            IFileProxy file;

            // The old entries are unbound from NodeOpenWith before the drop-down is cleared, so
            // the command drops its references to entries that are about to be discarded.
            // Separators are skipped because they were never bound.
            foreach (System.Windows.Forms.ToolStripItem toolStripItem in mOpenWithTSMI.DropDownItems)
            {
                if (toolStripItem is System.Windows.Forms.ToolStripMenuItem)
                {
                    CommandManager.GetCommand("NodeOpenWith").InvokerRemove(toolStripItem);
                }
            }
            mOpenWithTSMI.DropDownItems.Clear();
            file = proxy as IFileProxy;
            // A proxy that is not a file proxy, including null, leaves the submenu empty.
            // OnSelectionChanged then treats open as unavailable, because it checks
            // HasDropDownItems.
            if (file != null)
            {
                // The extension keeps its leading dot and is lowercased, for example ".BTC"
                // becomes ".btc", so the file-type lookups see one form regardless of the file
                // name's case.
                string ext = Path.GetExtension(file.Path).ToLowerInvariant();

                List<IFileEditor> editors = new List<IFileEditor>();
                UpdateEditorsList(file.TypedData.ProtocolType, editors, ext);

                List<System.Windows.Forms.ToolStripMenuItem> internals = new List<System.Windows.Forms.ToolStripMenuItem>();
                List<System.Windows.Forms.ToolStripMenuItem> externals1 = new List<System.Windows.Forms.ToolStripMenuItem>();
                List<System.Windows.Forms.ToolStripMenuItem> externals2 = new List<System.Windows.Forms.ToolStripMenuItem>();

                foreach (IFileEditor edt in editors)
                {
                    // Doubling "&" stops WinForms from reading it as a mnemonic marker, so an
                    // editor named "A&B" is shown as "A&B" rather than "AB" with an underlined B.
                    System.Windows.Forms.ToolStripMenuItem menuItem = new System.Windows.Forms.ToolStripMenuItem(edt.Name.Replace("&", "&&"));
                    // The NodeOpenWith command gets the editor and the extension through the
                    // item's Tag, as a two-element object array in that order.
                    menuItem.Tag = new object[] { edt, ext };
                    CommandManager.GetCommand("NodeOpenWith").InvokerAdd(menuItem);

                    // External editors get the shortcut icon and are disabled while FilesManager
                    // lists the file as open. Internal editors are never disabled here.
                    if (edt.IsExternal)
                    {
                        menuItem.Image = Studio.View.Module.General.Properties.Resources.GotoShortcutsHS;
                        if (FilesManager.OpenFiles.Contains(file))
                        {
                            menuItem.Enabled = false;
                        }

                        externals1.Add(menuItem);
                    }
                    else
                    {
                        internals.Add(menuItem);
                    }
                }

                // For each related file that FilesManager reports as existing, the sorted editors
                // of that file's own type are listed. Only external ones are added, labelled
                // "Editor [name.ext]", and their Tag carries the related file's extension instead
                // of the selected file's.
                foreach (string relatedPath in FilesManager.GetExistRelatedFiles(file.Path, file.TypedData.ProtocolType))
                {
                    string relatedPathExt = Path.GetExtension(relatedPath).ToLowerInvariant();
                    foreach (IFileEditor editor in FilesManager.SortEditors(FilesManager.Types.GetFileType(relatedPathExt, file.TypedData.ProtocolType).RelatedEditors))
                    {
                        if (editor.IsExternal)
                        {
                            System.Windows.Forms.ToolStripMenuItem menuItem = new System.Windows.Forms.ToolStripMenuItem(string.Format("{0} [{1}]", editor.Name.Replace("&", "&&"), Path.GetFileName(relatedPath).Replace("&", "&&")));
                            menuItem.Tag = new object[] { editor, relatedPathExt };
                            CommandManager.GetCommand("NodeOpenWith").InvokerAdd(menuItem);

                            if (editor.IsExternal)
                            {
                                menuItem.Image = Studio.View.Module.General.Properties.Resources.GotoShortcutsHS;
                                // The open-file check is made against the selected file, not the
                                // related file, so all these entries are disabled while the
                                // selected file is open.
                                if (FilesManager.OpenFiles.Contains(file))
                                {
                                    menuItem.Enabled = false;
                                }

                                externals2.Add(menuItem);
                            }
                        }
                    }
                }

                // The groups are added in a fixed order. Each separator is added only when both
                // sides have content: with 2 internal, 0 external and 1 related entry, the result
                // is two items, one separator, then one item.
                mOpenWithTSMI.DropDownItems.AddRange(internals.ToArray());
                if (internals.Count > 0 && externals1.Count > 0)
                {
                    mOpenWithTSMI.DropDownItems.Add(new System.Windows.Forms.ToolStripSeparator());
                }
                mOpenWithTSMI.DropDownItems.AddRange(externals1.ToArray());
                if ((internals.Count > 0 || externals1.Count > 0) && externals2.Count > 0)
                {
                    mOpenWithTSMI.DropDownItems.Add(new System.Windows.Forms.ToolStripSeparator());
                }
                mOpenWithTSMI.DropDownItems.AddRange(externals2.ToArray());
            }
        }

        //-----------------------------------------------------------------
        /// <summary>
        /// Updates editors list.
        /// </summary>
        private void UpdateEditorsList(int protocolType, List<IFileEditor> editors, string ext)
        {
            // Appends editors for every file type registered for this extension and protocol. When
            // no such type is registered, the list is left as it was.
            if (!FilesManager.Types.Contains(ext, protocolType))
            {
                return;
            }

            List<IFileEditor> furtherEditors = new List<IFileEditor>();
            // Each file type's editors are sorted by FilesManager.SortEditors on their own, and
            // then the groups are joined in file-type order, so the result is not sorted as a
            // whole.
            foreach (var fileType in FilesManager.Types.GetFilesType(ext, protocolType))
            {
                furtherEditors.AddRange(FilesManager.SortEditors(fileType.RelatedEditors));
            }

            // Duplicates are dropped both by reference and by name, and the first occurrence wins.
            // If two file types each offer an editor named "X", only the one from the first type
            // is kept.
            foreach (IFileEditor editor in furtherEditors)
            {
                var ed = editors.Find(edt => edt.Name.Equals(editor.Name));
                if (!editors.Contains(editor) && ed == null)
                {
                    editors.Add(editor);
                }
            }
        }

        //-----------------------------------------------------------------
        protected override void OnSelectionChanged(IElementProxy proxy)
        {
            // The "open with" submenu is rebuilt before any availability is decided, because
            // mOpenTSMI and mOpenWithTSMI below read its item count.
            base.OnSelectionChanged(proxy);
            PrepareOpenWithMenu(proxy);

            // For a null or incompatible selection, nothing else is updated, and the items keep
            // the state of the previous selection.
            if (proxy != null && IsCompatible(proxy.Data))
            {
                var tmpProxy = proxy as IFileProxy;
                var dataFileFolder = proxy.Data.GetFirstParentByType<DataFileFolder>();
                DataFile file = null;

                if (tmpProxy != null)
                {
                    file = tmpProxy.Data as DataFile;
                }

                // The protocol and folder flags each compare one value of the nearest
                // DataFileFolder ancestor, so at most one protocol flag and one folder-type flag
                // is true.
                bool isModbus = dataFileFolder.ProtocolType == (int)ProtocolTypeEnum.MODBUS;
                bool isIEC103 = dataFileFolder.ProtocolType == (int)ProtocolTypeEnum.IEC103;
                bool isCourier = dataFileFolder.ProtocolType == (int)ProtocolTypeEnum.COURIER;

                //is Settings folder
                bool isSettingsFolder = dataFileFolder.FolderTypeId == (int)FileFolderEnum.Settings;

                //is Structure folder
                bool isStructureFolder = dataFileFolder.FolderTypeId == (int)FileFolderEnum.Structure;

                //is Disturbance folder
                bool isDisturbancesFolder = dataFileFolder.FolderTypeId == (int)FileFolderEnum.Disturbances;

                bool isSclFolder = dataFileFolder.FolderTypeId == (int)FileFolderEnum.Icd;
                bool isScdFolder = dataFileFolder.FolderTypeId == (int)FileFolderEnum.Scd;

                //is SystemSettings folder
                bool isSystemSettingsFolder = dataFileFolder.FolderTypeId == (int)FileFolderEnum.SystemSettings;

                bool isTestFile = false;
                bool isStrFile = false;
                bool isApttimingsFileType = false;
                bool isBtFileType = false;
                // These two folder types count as disturbance folders for the IEEE save item,
                // alongside the plain disturbances folder.
                bool isOtherDisturbancesFolder = dataFileFolder.FolderTypeId == (int)FileFolderEnum.Iec61850Disturbances || dataFileFolder.FolderTypeId == (int)FileFolderEnum.FastDisturbances;
                bool isDefaultFile = false;

                if (file != null)
                {
                    // A file of the Test type counts as a test file only under IEC103; under other
                    // protocols it is treated like any other file.
                    if (file.DataFileType == DataFileType.Test && isIEC103)
                    {
                        isTestFile = true;
                    }

                    isDefaultFile = file.IsDefault;

                    // Only the extension is tested, without regard to case, so "report.TXT" in an
                    // IEC103 settings folder counts as a text file and gets the system open item
                    // instead of the settings-specific items.
                    if (isIEC103 && isSettingsFolder && Path.GetExtension(file.FullName).EndsWith(".txt", StringComparison.InvariantCultureIgnoreCase))
                    {
                        isStrFile = true;
                    }
                }

                // A settings file is anything in a settings folder except test files and IEC103
                // text files. Most settings commands below depend on this flag, not on the folder
                // type alone.
                bool isSettingsFile = isSettingsFolder && !isTestFile && !isStrFile;

                bool isSerialDeviceKind = isIEC103 || isModbus;
                bool isAccessible = Tools.IsElementAccessible(proxy.Data);
                bool containsComparatorFor = FilesManager.Comparators.ContainsComparatorFor(tmpProxy);                
                // The settings file stored as the first side of a pending comparison, or null when
                // none has been chosen yet.
                IElementProxy toCompareElt = DataFacade.ContextElements.GetElementAt<ToCompareSettingsContextElement>();

                bool availableCompReselect = (isSettingsFile && toCompareElt != null);
                // This relies on the proxy's Equals to decide whether the selected node is the
                // stored first file itself.
                bool isSameAsToCompare = isSettingsFile && proxy.Equals(toCompareElt);
                bool isOnSameFolderAsToCompare = false;

                // Without a device ancestor these defaults stand: model support is assumed,
                // extended-platform features are off, and file transfer operations are not
                // allowed.
                bool isNotModel610 = true;
                bool isExtendedPlatform = false;
                bool allowFileTransferModeOperations = false;
                bool isPg89Device = false;
                bool isETHER = false;

                DataDevice device = proxy.Data.GetFirstParentByType<DataDevice>();
                if (device != null)
                {
                    isExtendedPlatform = device.ExtendedPlatform;
                    allowFileTransferModeOperations = device.AllowFileTransferModeOperations;

                    // Only extended-platform devices classify structure-folder files. BT files
                    // enable the binary conversion item and HEX files enable the BTC conversion
                    // item.
                    if (file != null && isExtendedPlatform && isStructureFolder)
                    {
                        if (file.DataFileType == DataFileType.Bt)
                        {
                            isBtFileType = true;
                        }
                        else if (file.DataFileType == DataFileType.Hex)
                        {
                            isApttimingsFileType = true;
                        }
                    }

                    // Test files on a device flagged as PG89 have the Open entries hidden further
                    // down.
                    if (file != null && file.DataFileType == DataFileType.Test && device.IsPg89Device)
                    {
                        isPg89Device = true;
                    }

                    // The flag holds only when the device proxy reports both model and type as
                    // supported. If the device has no IDeviceProxy, the flag stays true.
                    IDeviceProxy deviceProxy = DataFacade.Proxies[device] as IDeviceProxy;
                    if (deviceProxy != null)
                    {
                        isNotModel610 = deviceProxy.IsModelSupported && deviceProxy.IsTypeSupported;
                    }

                    isETHER = device.IsEProDevice;
                }

                bool isMCLFolderAvailable = false;

                // The folder proxy's IsSupported decides whether the ICD-related items may be
                // shown.
                if (dataFileFolder != null)
                {
                    IFileFolderProxy mclfileFolderProxy = DataFacade.Proxies[dataFileFolder] as IFileFolderProxy;
                    if (mclfileFolderProxy != null)
                    {
                        isMCLFolderAvailable = mclfileFolderProxy.IsSupported;
                    }
                }

                bool isIEC61850FolderAvailable = false;

                // This reads the same folder proxy's IsSupported as the block above, so this flag
                // always equals isMCLFolderAvailable; it gates the SCD-related items.
                if (dataFileFolder != null)
                {
                    IFileFolderProxy iec61850fileFolderProxy = DataFacade.Proxies[dataFileFolder] as IFileFolderProxy;
                    if (iec61850fileFolderProxy != null)
                    {
                        isIEC61850FolderAvailable = iec61850fileFolderProxy.IsSupported;
                    }
                }

                // Defaults to true. Only a selection whose proxy implements IValidable can clear
                // it, and the verify items are shown only when it is false.
                bool isISaFolderAvailable = true;
                IValidable validableProxy = proxy as IValidable;
                if (validableProxy != null)
                {
                    isISaFolderAvailable = validableProxy.IsSupported;
                }

                // Non-serial protocols pass regardless of model. IEC103 and Modbus need
                // isNotModel610 to be true.
                var alSupportedModelAndType = (!isSerialDeviceKind || isNotModel610);
                bool sclVisibility = false;

                // The MCL import item needs a numeric device model from 610 to 629 inclusive:
                // "615" qualifies, "630" does not. A non-numeric or null model makes int.Parse
                // throw, and the catch leaves the item hidden.
                if (alSupportedModelAndType && isAccessible && isSettingsFile && isIEC103 && device != null)
                {
                    int iModel = 0;
                    try
                    {
                        iModel = int.Parse(device.Model);
                        if (iModel >= 610 && iModel < 630)
                        {
                            sclVisibility = true;
                        }
                    }
                    catch (Exception)
                    {
                    }
                }

                // Files are comparable when their folders share the folder type and protocol, not
                // when they are the same folder. Settings folders of two IEC103 devices therefore
                // match.
                if (availableCompReselect)
                {
                    var compareTo = DataFacade.ContextElements.GetElementAt<ToCompareSettingsContextElement>().Data.GetFirstParentByType<DataFileFolder>();
                    isOnSameFolderAsToCompare = compareTo != null && dataFileFolder.FolderTypeId == compareTo.FolderTypeId && dataFileFolder.ProtocolType == compareTo.ProtocolType;
                }

                // The IEEE save is offered in any disturbance folder type, except on EPro devices.
                mDisturbancesSaveAsTSMI.Available = !isETHER && (isDisturbancesFolder || isOtherDisturbancesFolder);
                mSaveInPrintFileTSMI.Available = alSupportedModelAndType && isAccessible && isSettingsFile && isIEC103;
                mSaveInPrintFileWithUserNotesTSMI.Available = alSupportedModelAndType && isAccessible && isSettingsFile && isIEC103;

                // User data folders get only the system open item. The internal Open entries, the
                // toolbar button and the submenu are hidden there whatever editors exist.
                if (dataFileFolder.IsUserDataFolder)
                {
                    mSystemOpenWithTSMI.Available = true;
                    mOpenTSMI.Available = false;
                    mOpenTSB.Available = false;
                    mOpenWithTSMI.Available = false;
                }
                else
                {
                    mSystemOpenWithTSMI.Available = isStrFile;
                    // Open needs an accessible element, at least one "open with" entry, and a
                    // folder and extension accepted by
                    // IsOpenOptionAvailableDependingOnProtocolType.
                    bool isOpenAvailable = isAccessible && mOpenWithTSMI.HasDropDownItems && IsOpenOptionAvailableDependingOnProtocolType(dataFileFolder, proxy.Data as DataFile);
                    // IEC103 test files keep the Open menu entry even when that check fails, but
                    // not the toolbar button. PG89 test files lose both.
                    mOpenTSMI.Available = (isOpenAvailable || isTestFile) && !isPg89Device;
                    mOpenTSB.Available = isOpenAvailable && !isPg89Device;
                    // The submenu is shown only with more than one drop-down item, so a single
                    // editor is reachable only through Open; test files never show it.
                    mOpenWithTSMI.Available = mOpenWithTSMI.DropDownItems.Count > 1 && !isTestFile;
                }

                mOpenInSelectedLanguageTSMI.Available = isAccessible && isSettingsFile && !isETHER;
                mOpenInReferenceLanguageTSMI.Available = isAccessible && isSettingsFile && isIEC103;
                mOpenInRegionalLanguageTSMI.Available = isAccessible && isSettingsFile && isIEC103;

                bool isTemplate = false;
                // The template flag is read only when the facade holds a proxy for the device;
                // otherwise the file is treated as not belonging to a template.
                if (device != null && DataFacade.Proxies.Contains(device))
                {
                    isTemplate = device.IsTemplate;
                }

                mUploadMenuTSMI.Available = isAccessible && isSystemSettingsFolder && !isTemplate;
                mSendEProTSMI.Available = isAccessible && isETHER && isSettingsFolder && !isTemplate;
                // On non-extended devices the upload item is always enabled; on extended ones it
                // follows the device's file-transfer permission.
                mUploadMenuTSMI.Enabled = !isExtendedPlatform ? true : allowFileTransferModeOperations;
                // The EPro send item is enabled whenever it is shown, so it is never visible but
                // disabled.
                mSendEProTSMI.Enabled = mSendEProTSMI.Available;

                mExportCAPETSMI.Available = alSupportedModelAndType && isAccessible && isSettingsFile && !isETHER;
                mImportCAPETSMI.Available = alSupportedModelAndType && isAccessible && isSettingsFile && !isETHER;
                // The export/import separator follows its two items, so it is not shown without
                // them.
                mExportImportSeperator.Available = mExportCAPETSMI.Available || mImportCAPETSMI.Available;

                mIec103ConvertSettingsFileTSMI.Available = isNotModel610 && isAccessible && isSettingsFile && isIEC103;
                mModbusConvertSettingsFileTSMI.Available = isNotModel610 && isAccessible && isSettingsFile && isModbus;
                mCourierConvertSettingsFileTSMI.Available = isNotModel610 && isAccessible && isSettingsFile && isCourier;
                
                mIec103ImportMCLTSMI.Available = sclVisibility;
                mIec103ExportICDTSMI.Available = alSupportedModelAndType && isAccessible && isSettingsFile && isIEC103 && !isExtendedPlatform;
                mIec103CyclicReadOutTSMI.Available = false;
                // The open separator appears if any item of the open, submenu, export/import,
                // conversion or ICD export group above it is shown.
                mOpenSeparator.Available = mOpenTSMI.Available || mOpenWithTSMI.Available || mExportCAPETSMI.Available || mImportCAPETSMI.Available || mIec103ConvertSettingsFileTSMI.Available || mModbusConvertSettingsFileTSMI.Available || mCourierConvertSettingsFileTSMI.Available || mIec103ExportICDTSMI.Available;

                mExportSclFileTSMI.Available = isMCLFolderAvailable && isAccessible && isSclFolder && (isIEC103 || isCourier);
                // Enabled is reset to true on every selection and then narrowed only in the case
                // below, so a value set for an earlier selection does not carry over.
                mExportSclFileTSMI.Enabled = true;

                if (isMCLFolderAvailable && isAccessible && isSclFolder && (isCourier || isIEC103))
                {
                    // Inside ICD folders of IEC103 or Courier devices, the export follows whether
                    // the device reports that folder as enabled.
                    mExportSclFileTSMI.Enabled = device.CheckIfFileFolderIsEnabled(FileFolderEnum.Icd);
                }
               

                // The verify-template item appears only where the proxy's validation cleared
                // isISaFolderAvailable. Its tooltip is reassigned on every selection, so it also
                // follows language changes.
                mVerifyIcdTemplateTSMI.Available = isMCLFolderAvailable && isAccessible && isSclFolder && !isISaFolderAvailable && (isIEC103 || isCourier);
                mVerifyIcdTemplateTSMI.Enabled = true;
                mVerifyIcdTemplateTSMI.ToolTipText = LanguageResources.GetString("ThisFileIsNotFullyCompliantAndCanBeConverted");
                if (isMCLFolderAvailable && isAccessible && isSclFolder && (isCourier || isIEC103))
                { 
                    mVerifyIcdTemplateTSMI.Enabled = device.CheckIfFileFolderIsEnabled(FileFolderEnum.Icd);
                }

                // The Ed2 export is never offered for ".log" files in an SCD folder; the
                // comparison is on the lowercased extension.
                mExportSclEd2FileTSMI.Available = isIEC61850FolderAvailable && isAccessible && isScdFolder && (isCourier || isIEC103) && Path.GetExtension(file.Name).ToLowerInvariant() != ".log";
                mExportSclEd2FileTSMI.Enabled = true;

                if (isIEC61850FolderAvailable && isAccessible && isScdFolder && (isCourier || isIEC103))
                {
                    mExportSclEd2FileTSMI.Enabled = device.CheckIfFileFolderIsEnabled(FileFolderEnum.Scd);
                }
                
                mVerifyCidTSMI.Available = isIEC61850FolderAvailable && isAccessible && isScdFolder && !isISaFolderAvailable && (isCourier || isIEC103);
                mVerifyCidTSMI.Enabled = true;
                if (isIEC61850FolderAvailable && isAccessible && isScdFolder && !isISaFolderAvailable && (isCourier || isIEC103))
                {
                    mVerifyCidTSMI.Enabled = device.CheckIfFileFolderIsEnabled(FileFolderEnum.Scd);
                }


                // Stage one: with no stored first file, "To" stores the current one. Once a file
                // is stored, "Reselect" replaces it. "Compare" appears only for a different file
                // in a folder with the same type and protocol. With a stored file A in an IEC103
                // settings folder, selecting B in another IEC103 settings folder shows Reselect
                // and Compare.
                mCompareSettingsToTSMI.Available = alSupportedModelAndType && isAccessible && isSettingsFile && !availableCompReselect && containsComparatorFor;
                mCompareSettingsToReselectTSMI.Available = alSupportedModelAndType && isAccessible && isSettingsFile && availableCompReselect && containsComparatorFor;
                mCompareSettingsTSMI.Available = alSupportedModelAndType && isAccessible && isSettingsFile && !isSameAsToCompare && availableCompReselect && isOnSameFolderAsToCompare && containsComparatorFor;
                // Comparing with an external file needs neither a stored first file nor a matching
                // folder.
                mCompareSettingsWithExternalTSMI.Available = alSupportedModelAndType && isAccessible && isSettingsFile && containsComparatorFor;

                var isCompareSettingsAvailableFromNodes = mCompareSettingsToTSMI.Available || mCompareSettingsToReselectTSMI.Available || mCompareSettingsTSMI.Available || mCompareSettingsWithExternalTSMI.Available;


                // DNP comparisons apply to files in Dnp3Custom folders. Unlike settings files,
                // they have no test-file or text-file exclusion.
                var isDnpFolder = dataFileFolder.FolderTypeId == (int)FileFolderEnum.Dnp3Custom;
                var isDnpToCompare = DataFacade.ContextElements.GetElementAt<ToCompareDnpContextElement>();
                bool availableDnpCompReselect = (isDnpFolder && isDnpToCompare != null);
                bool isSameAsDnpToCompare = isDnpFolder && proxy.Equals(isDnpToCompare);
                bool isOnSameDnpFolderAsToCompare = false;

                if (availableDnpCompReselect)
                {
                    var compareTo = DataFacade.ContextElements.GetElementAt<Studio.View.Module.Document.SettingsDocumentContext.ToCompareDnpContextElement>().Data.GetFirstParentByType<DataFileFolder>();
                    isOnSameDnpFolderAsToCompare = compareTo != null && dataFileFolder.FolderTypeId == compareTo.FolderTypeId && dataFileFolder.ProtocolType == compareTo.ProtocolType;
                }

                mCompareDnpToTSMI.Available = alSupportedModelAndType && isAccessible && isDnpFolder && !availableDnpCompReselect && containsComparatorFor;
                mCompareDnpToReselectTSMI.Available = alSupportedModelAndType && isAccessible && isDnpFolder && availableDnpCompReselect && containsComparatorFor;
                mCompareDnpsTSMI.Available = alSupportedModelAndType && isAccessible && isDnpFolder && !isSameAsDnpToCompare && availableDnpCompReselect && isOnSameDnpFolderAsToCompare && containsComparatorFor;
                mCompareDnpWithExternalTSMI.Available = alSupportedModelAndType && isAccessible && isDnpFolder && containsComparatorFor;

                // DNP conversion is shown for Courier DNP folders but enabled only when the model
                // is supported and the element is accessible.
                mConvertDnpFileTSMI.Available = isDnpFolder && isCourier;
                mConvertDnpFileTSMI.Enabled = isNotModel610 && isAccessible;

                var isDnpCompareAvailableFromNodes = mCompareDnpToTSMI.Available || mCompareDnpToReselectTSMI.Available || mCompareDnpsTSMI.Available || mCompareDnpWithExternalTSMI.Available;

                // The compare separator is shown if any settings or DNP compare item is available.
                mCompareSeparator.Available = isCompareSettingsAvailableFromNodes || isDnpCompareAvailableFromNodes;

                //Enable/Disable All commands
                mEditTSB.Available = !isTestFile;
                // The rename item and button are hidden for test files, but stay for every other
                // file.
                mEditTSMI.Available = !isTestFile;

                // For IEC103 or Courier with a supported folder, the common node commands follow
                // the device's ICD or SCD folder state. Other folder types get true here, which
                // re-enables commands disabled by an earlier selection.
                if ((isCourier || isIEC103) && (isMCLFolderAvailable || isIEC61850FolderAvailable))
                {
                    bool isFolderEnabled = true;

                    if (isSclFolder)
                    {
                        isFolderEnabled = device.CheckIfFileFolderIsEnabled(FileFolderEnum.Icd);
                    }
                    else if (isScdFolder)
                    {
                        isFolderEnabled = device.CheckIfFileFolderIsEnabled(FileFolderEnum.Scd);
                    }

                    mOpenTSB.Enabled = isFolderEnabled;
                    mOpenTSMI.Enabled = isFolderEnabled;
                    mEditTSB.Enabled = isFolderEnabled;
                    mEditTSMI.Enabled = isFolderEnabled;
                    mDeleteTSB.Enabled = isFolderEnabled;
                    mDeleteTSMI.Enabled = isFolderEnabled;
                    mCutTSB.Enabled = isFolderEnabled;
                    mCutTSMI.Enabled = isFolderEnabled;
                    mCopyTSB.Enabled = isFolderEnabled;
                    mCopyTSMI.Enabled = isFolderEnabled;
                    mShowPropertiesTSB.Enabled = isFolderEnabled;
                    mShowPropertiesTSMI.Enabled = isFolderEnabled;
                    // Paste is only ever switched off here, never on; an already disabled paste
                    // button stays disabled.
                    if (mPasteTSB.Enabled)
                    {
                        mPasteTSB.Enabled = isFolderEnabled;
                    }
                }

                // The BT conversion requires an extended platform, which isBtFileType already
                // implies, since it is set only on such devices.
                mConvertToBinaryTSMI.Available = isExtendedPlatform && isBtFileType;
                mConvertBTCtoBinaryFileTSMI.Available = isApttimingsFileType;

                // The set-as-default entry is hidden for the file that is already the default.
                mSetAsDefaultTSMI.Available = !isDefaultFile;
            }
        }

        /// <summary>
        /// Unbinds the fixed menu items and the open button from their commands when disposing.
        /// base.Dispose runs in a finally block, so base cleanup happens even if an unbind throws.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            try
            {
                if (disposing)
                {
                    //Unregister commands
                    CommandManager.GetCommand("NodeOpen").InvokerRemove(mOpenTSMI);
                    CommandManager.GetCommand("NodeOpen").InvokerRemove(mOpenDfltTSMI);
                    CommandManager.GetCommand("CompareSettingsFileReselect").InvokerRemove(mCompareSettingsToReselectTSMI);
                    CommandManager.GetCommand("CompareSettingsFileTo").InvokerRemove(mCompareSettingsToTSMI);
                    CommandManager.GetCommand("CompareSettingsFiles").InvokerRemove(mCompareSettingsTSMI);
                    CommandManager.GetCommand("CompareSettingsFileWithExternal").InvokerRemove(mCompareSettingsWithExternalTSMI);

                    CommandManager.GetCommand("CompareDnpFileReselect").InvokerRemove(mCompareDnpToReselectTSMI);
                    CommandManager.GetCommand("CompareDnpFileTo").InvokerRemove(mCompareDnpToTSMI);
                    CommandManager.GetCommand("CompareDnpFiles").InvokerRemove(mCompareDnpsTSMI);
                    CommandManager.GetCommand("CompareDnpFileWithExternal").InvokerRemove(mCompareDnpWithExternalTSMI);
                    CommandManager.GetCommand("ConvertDnpFile").InvokerRemove(mConvertDnpFileTSMI);
                    CommandManager.GetCommand("FileUploadMenu").InvokerRemove(mUploadMenuTSMI);
                    CommandManager.GetCommand("FileUploadEPro").InvokerRemove(mSendEProTSMI);
                    CommandManager.GetCommand("SettingsFileExport").InvokerRemove(mExportCAPETSMI);
                    CommandManager.GetCommand("SettingsFileImport").InvokerRemove(mImportCAPETSMI);

                    CommandManager.GetCommand("ExportSclFile").InvokerRemove(mExportSclFileTSMI);
                    CommandManager.GetCommand("ExportSclEd2File").InvokerRemove(mExportSclEd2FileTSMI);
                    CommandManager.GetCommand("VerifyIcdTemplate").InvokerRemove(mVerifyIcdTemplateTSMI);
                    CommandManager.GetCommand("VerifyCid").InvokerRemove(mVerifyCidTSMI);

                    CommandManager.GetCommand("FileExportICD").InvokerRemove(mIec103ExportICDTSMI);
                    CommandManager.GetCommand("FileIec103ConvertSettingsFile").InvokerRemove(mIec103ConvertSettingsFileTSMI);
                    CommandManager.GetCommand("FileModbusConvertSettingsFile").InvokerRemove(mModbusConvertSettingsFileTSMI);
                    CommandManager.GetCommand("FileCourierConvertSettingsFile").InvokerRemove(mCourierConvertSettingsFileTSMI);
                    CommandManager.GetCommand("FileImportMCL").InvokerRemove(mIec103ImportMCLTSMI);
                    CommandManager.GetCommand("CyclicReadOut").InvokerRemove(mIec103CyclicReadOutTSMI);
                    CommandManager.GetCommand("FileDisturbancesSaveAs").InvokerRemove(mDisturbancesSaveAsTSMI);
                    CommandManager.GetCommand("FileSaveInPrintFile").InvokerRemove(mSaveInPrintFileTSMI);
                    CommandManager.GetCommand("FileSaveInPrintFileWithUserNotes").InvokerRemove(mSaveInPrintFileWithUserNotesTSMI);
                    CommandManager.GetCommand("NodeOpen").InvokerRemove(mOpenTSB);
                    CommandManager.GetCommand("BTCConvertToBinaryFile").InvokerRemove(mConvertToBinaryTSMI);
                    CommandManager.GetCommand("BTCConvertBTCToBinaryFile").InvokerRemove(mConvertBTCtoBinaryFileTSMI);
                    CommandManager.GetCommand("NodeSetDefaultFile").InvokerRemove(mSetAsDefaultTSMI);

                    CommandManager.GetCommand("SystemOpenWith").InvokerRemove(mSystemOpenWithTSMI);
                }
            }
            finally
            {
                base.Dispose(disposing);
            }
        }

        
        /// <summary>
        /// Decides whether Open applies to a file in a folder. A null folder or file returns false,
        /// and any protocol other than IEC103 returns true. For IEC103, each folder type accepts
        /// certain extensions, without regard to case: in Events, "a.LOG" passes and "a.txt" does
        /// not. Unlisted folder types, including Settings, return false.
        /// </summary>
        private bool IsOpenOptionAvailableDependingOnProtocolType(DataFileFolder fileFolder, DataFile file)
        {
          
            if (fileFolder == null || file == null)
            {
                return false;
            }

            if (fileFolder.ProtocolType != (int)ProtocolTypeEnum.IEC103)
            {
                return true;
            }

            switch ((FileFolderEnum)fileFolder.FolderTypeId)
            {
                case FileFolderEnum.SystemSettings:
                    return file.Name.EndsWith(".mtd", StringComparison.InvariantCultureIgnoreCase);

                case FileFolderEnum.Structure:
                    // Structure folders accept four extensions. This matches the BT and HEX file
                    // types that OnSelectionChanged gives binary conversion items.
                    return file.Name.EndsWith(".btc", StringComparison.InvariantCultureIgnoreCase) || file.Name.EndsWith(".hex", StringComparison.InvariantCultureIgnoreCase) || file.Name.EndsWith(".xml", StringComparison.InvariantCultureIgnoreCase) || file.Name.EndsWith(".bbt", StringComparison.InvariantCultureIgnoreCase);

                case FileFolderEnum.RootFileSystem:
                    return true;

                case FileFolderEnum.Icd:
                    return true;

                case FileFolderEnum.Disturbances:
                case FileFolderEnum.Iec103_61850:
                case FileFolderEnum.FastDisturbances:
                case FileFolderEnum.FaultRecords:
                case FileFolderEnum.Oscillography:
                case FileFolderEnum.Iec61850Disturbances:
                    // All disturbance-style folder types share one rule: a ".sfd" or ".cfg" file
                    // opens, and any other file in them does not.
                    return file.Name.EndsWith(".sfd", StringComparison.InvariantCultureIgnoreCase) || file.Name.EndsWith(".cfg", StringComparison.InvariantCultureIgnoreCase);

                case FileFolderEnum.Events:
                    return file.Name.EndsWith(".log", StringComparison.InvariantCultureIgnoreCase);

                case FileFolderEnum.Scd:
                    return true;

                default:
                    return false;
            }
        }
    }
}
