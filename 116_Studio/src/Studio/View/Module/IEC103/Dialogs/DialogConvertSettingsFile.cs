/*
 * Converts an IEC 103 settings file to another data model (device type, model and language),
 * optionally carrying the user notes across. Building the dialog creates its presenter and at once
 * fills the list of target data models for the proxy's device. Convert runs the library conversion
 * into the destination path. When notes are requested, it matches each source note to the
 * destination setting at the same column and row and writes the pairs to a .dscp file beside the
 * destination. mWasLogGenerated afterwards tells whether the conversion log file exists.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using Studio.View.Module.Document.Dialogs;
using Studio.Data.Library;
using Studio.Data.Security;
using System.IO;
using Studio.Data.Driver.File;
using Studio.View.Module.Document.SettingsDocumentFactories;
using Studio.Data.Driver.File.Iec103;
using Studio.Data.Driver.Iec103;
using Studio.View.Module.IEC103.Documents.Settings;
using Studio.Data.Driver;
using Studio.Data.Model;

namespace Studio.View.Module.IEC103.Dialogs
{
    public class DialogConvertSettingsFile : DialogConvertSettingsFileBase
    {
        private System.ComponentModel.IContainer components = null;

        public DialogConvertSettingsFile(IFileProxy proxy)
            : base(proxy)
        {
            InitializeComponent();
            // The presenter gets this view and then builds the list from the proxy; the list stays
            // as it was if the proxy or the device is null.
            Presenter = new DialogConvertSettingsFilePresenter(this);

            Presenter.BuildDatamodelsList(proxy);
        }

        /// <summary>
        /// Tells the base dialog that conversion with user notes is available here.
        /// </summary>
        protected override bool IsConversionWithUserNotesSupported()
        {
            return true;
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            this.SuspendLayout();
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.ClientSize = new System.Drawing.Size(343, 360);
            this.Name = "DialogConvertSettingsFile";
            this.ResumeLayout(false);
            this.PerformLayout();
        }
    }

    class DialogConvertSettingsFilePresenter : DialogConvertSettingsFilePresenterBase
    {
        public DialogConvertSettingsFilePresenter(IDialogConvertSettingsFile view)
            : base(view)
        {
        }

        /// <summary>
        /// Joins type, model and language with underscores and appends FileExt, so type "T", model
        /// "M", lang "EN" gives "T_M_EN" plus the extension; a null struct gives an empty string.
        /// </summary>
        public override string GenerateFileName(DataModelStruct dms)
        {
            string name = String.Empty;
            if (dms != null)
            {
                name = String.Format("{0}_{1}_{2}{3}", dms.type, dms.model, dms.lang, FileExt);
            }
            return name;
        }

        /// <summary>
        /// Walks the tree recursively and fills builder with each setting's description, keyed by
        /// (Column, Row). It returns null on every path, so results reach the caller only through
        /// builder. A duplicate (Column, Row) makes Dictionary.Add throw.
        /// </summary>
        private AIec103Setting CreateUserNotesMap(ISettingsCollection collection, Dictionary<KeyValuePair<int, int>, string> builder)
        {
            if (collection == null)
            {
                return null;
            }
            for (int i = 0; i < collection.Count; i++)
            {
                ISettingElement element = collection.GetChild(i);
                AIec103Setting aSetting = element as AIec103Setting;
                // A setting with an empty description is not recorded, but if it is also a
                // collection it falls to the else branch and its children are still searched.
                if (aSetting != null && aSetting.Description.Length > 0)
                {
                    builder.Add(new KeyValuePair<int, int>(aSetting.Column, aSetting.Row), aSetting.Description);
                }
                else
                {
                    ISettingsCollection coll = element as ISettingsCollection;
                    if (coll != null)
                    {
                        AIec103Setting setting = CreateUserNotesMap(coll, builder);
                        if (setting != null)
                        {
                            if (setting.Description.Length > 0)
                            {
                                builder.Add(new KeyValuePair<int, int>(setting.Column, setting.Row), setting.Description);
                            }
                        }
                    }
                }
            }
            return null;
        }

        /// <summary>
        /// Records the GenericId of every AIec103Setting under its (Column, Row), whether or not it
        /// has a description. Any element that is also a collection is then walked recursively,
        /// even after being recorded itself. Duplicate positions make Add throw.
        /// </summary>
        private AIec103Setting EnumerateSettings(ISettingsCollection collection, Dictionary<KeyValuePair<int, int>, int> builder)
        {
            if (collection == null)
            {
                return null;
            }
            for (int i = 0; i < collection.Count; i++)
            {
                ISettingElement element = collection.GetChild(i);
                AIec103Setting aSetting = element as AIec103Setting;
                if (aSetting != null)
                {
                    builder.Add(new KeyValuePair<int, int>(aSetting.Column, aSetting.Row), aSetting.GenericId);
                }
                ISettingsCollection coll = element as ISettingsCollection;
                if (coll != null)
                {
                    AIec103Setting setting = EnumerateSettings(coll, builder);
                    if (setting != null)
                    {
                        builder.Add(new KeyValuePair<int, int>(setting.Column, setting.Row), setting.GenericId);
                    }
                }
            }
            return null;
        }

        public override void BuildDatamodelsList(IFileProxy proxy)
        {
            Proxy = proxy;
            if (Proxy == null)
            {
                return;
            }

            if (Device == null)
            {
                return;
            }
            ARelayModelCollection relayModelCollection = DataFacade.GetModels(DataFacade.GetSupoortedDeviceTypes(1), Device.Type);
            // The list is cleared only once the proxy and device checks have passed, so an early
            // return keeps the old entries.
            DataModelsList.Clear();
            if (relayModelCollection != null)
            {
                foreach (ARelayModel relayModel in relayModelCollection)
                {
                    ALangDescCollection langDescCollection = DataFacade.GetLanguages(relayModel);
                    if (langDescCollection != null)
                    {
                        foreach (ALangDesc langDesc in langDescCollection)
                        {
                            // A model/language pair is skipped only when both match the device's
                            // current ones, ignoring case. The same model in another language is
                            // therefore still offered.
                            if (!Device.Model.Equals(relayModel.Name, StringComparison.OrdinalIgnoreCase) || !Device.Language.Equals(langDesc.Name, StringComparison.OrdinalIgnoreCase))
                            {
                                DataModelStruct dms = new DataModelStruct();
                                dms.type = Device.Type;
                                dms.model = relayModel.Name;
                                dms.lang = langDesc.Name;
                                DataModelsList.Add(dms);
                            }
                        }
                    }
                }
            }
        }

        public override void Convert(DataModelStruct dmStruct, string strDstFilePath, bool addUserNotes)
        {
            // Reset first so that any early return reports no log.
            mWasLogGenerated = false;
            if (dmStruct == null)
            {
                return;
            }
            DataModelStruct dms = dmStruct;
            string sDataModelName = AIec103File.GetDataModelFullName(dms.type, dms.model, dms.lang);
            if (!String.IsNullOrEmpty(sDataModelName))
            {
                // Only the file-name part of the full data model name is handed to the conversion.
                sDataModelName = Path.GetFileName(sDataModelName);
            }
            if (!String.IsNullOrEmpty(sDataModelName) && Proxy != null)
            {
                string logFilePath = LogFilePath;
                try
                {
                    // The old log is removed so that its presence after conversion reflects this
                    // run; failures to delete are ignored.
                    if (File.Exists(logFilePath))
                    {
                        File.Delete(logFilePath);
                    }
                }
                catch { }
                AIec103File.ConvertSettingsFile(Proxy.Path, strDstFilePath, sDataModelName);
                if (addUserNotes == true)
                {
                    AIec103File file = new AIec103File();
                    AIec103File file2 = new AIec103File();
                    file.FilePath = Path.GetDirectoryName(this.Proxy.Path);
                    file.FileName = Path.GetFileName(this.Proxy.Path);
                    file2.FilePath = Path.GetDirectoryName(strDstFilePath);
                    file2.FileName = Path.GetFileName(strDstFilePath);
                    // Both the source and the converted file must read with ERR_OK. Otherwise no
                    // .dscp file is written, though both objects are still disposed below.
                    if (file.Read() == (int)Studio.Data.Driver.File.AFileIO.tagError.ERR_OK && file2.Read() == (int)Studio.Data.Driver.File.AFileIO.tagError.ERR_OK)
                    {
                        Dictionary<KeyValuePair<int, int>, string> builder = new Dictionary<KeyValuePair<int, int>, string>();
                        CreateUserNotesMap(file.SettingsCollection, builder);

                        var dm = new IEC103SettingsDocumentModel(new IEC103SettingsDocumentFactory().CreateSettingsDocumentFormatter());
                        dm.BuildModelData(file2.SettingsCollection);

                        Dictionary<KeyValuePair<int, int>, int> builder2 = new Dictionary<KeyValuePair<int, int>, int>();
                        // Builds position-to-id for the converted file, so notes can be moved by
                        // matching positions between the old and new layouts.
                        EnumerateSettings(file2.SettingsCollection, builder2);

                        string dscpFile = Path.ChangeExtension(strDstFilePath, ".dscp");
                        List<string> userNotesForDstFile = new List<string>();
                        // Source notes whose position is missing in the destination are dropped.
                        // The list alternates id, note: a note "Trip delay" at (2,5), with
                        // destination GenericId 40 at (2,5), adds "40" then "Trip delay".
                        foreach (var item1 in builder)
                        {
                            int dstSettingGenericId;
                            if (builder2.TryGetValue(item1.Key, out dstSettingGenericId))
                            {
                                userNotesForDstFile.Add(dstSettingGenericId.ToString());
                                userNotesForDstFile.Add(item1.Value);
                            }
                        }
                        // The .dscp file takes the destination's path with its extension changed,
                        // e.g. out\a.xyz becomes out\a.dscp.
                        ASettingsDescriptionParser.ForceWriteDscpFile(dscpFile, userNotesForDstFile);
                    }
                    file.Dispose();
                    file2.Dispose();
                }
                try
                {
                    // True when the conversion left a log file at LogFilePath. If the check
                    // throws, the flag stays false.
                    mWasLogGenerated = File.Exists(logFilePath);
                }
                catch { }
            }
        }
    }
}
