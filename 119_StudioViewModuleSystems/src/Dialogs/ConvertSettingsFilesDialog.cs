using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using Melrovex.Globalization;
using Studio.Data.Facade;
using Studio.Data.Facade.FilesManagement;
using Studio.Data.Facade.Settings.SettingsConvert;
using Studio.Data.Library;
using Studio.Data.Model;
using Studio.Data.Model.Configuration;
using Studio.Infrastructure;
using Studio.View.Controls.Dialog;
using Studio.View.Module.General.NodeHelper;
using Studio.View.Module.General.TLV;
using Studio.View.Module.General.TLV.Controls;
using Studio.View.Module.General.TLV.Elements.File;
using Studio.View.Module.Systems.Managers.Models;

namespace Studio.View.Module.Systems.Dialogs
{
    /// <summary>
    /// Lists the settings files of the system; the checked ones are converted to the current
    /// version of their device's type and model, into a chosen folder.
    /// </summary>
    public class ConvertSettingsFilesDialog : Form
    {
        private readonly StorageProxy mStorageProxy;
        private readonly NodeHelperCollection mNodeHelpers;
        private readonly IFilesManager mFilesManager;
        private readonly IDataFacade mDataFacade;
        private readonly TLVControl mSystemTree = new TLVControl();
        private readonly Button mOkButton = new Button();
        private ConvertFilesModel mModel;

        public ConvertSettingsFilesDialog(StorageProxy storageProxy, NodeHelperCollection nodeHelpers, IFilesManager filesManager, string lastConvertPath, IDataFacade dataFacade)
        {
            mStorageProxy = storageProxy;
            mNodeHelpers = nodeHelpers;
            mFilesManager = filesManager;
            mDataFacade = dataFacade;
            LastConvertPath = lastConvertPath;

            CheckBoxTLVControl checkBoxTlvControl = new CheckBoxTLVControl();
            checkBoxTlvControl.EditEnabled = true;
            checkBoxTlvControl.ActivityProperty = "IsActive";
            checkBoxTlvControl.DataPropertyName = "IsSelected";
            checkBoxTlvControl.ThreeState = false;
            checkBoxTlvControl.CheckStateChanged += (sender, e) => UpdateOKButtonAvailability();
            mSystemTree.NodeControls.Add(checkBoxTlvControl);
            mSystemTree.NodeControls.Add(new IconTLVControl());
            mSystemTree.NodeControls.Add(new TextBoxTLVControl { EditEnabled = false, ColorProperty = "ForeColor", FontProperty = "NodeFont", DataPropertyName = "Text", NameProperty = "Name", LeftMargin = 3, EditOnDlbClick = false });
            mSystemTree.DefaultToolTipProvider = new TLVElementToolTipProvider();
            mSystemTree.SetBounds(12, 12, 420, 360);
            mSystemTree.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;

            Button cancelButton = new Button { DialogResult = DialogResult.Cancel, Location = new Point(357, 382), Anchor = AnchorStyles.Bottom | AnchorStyles.Right, Text = LanguageResources.GetString("Cancel") };
            mOkButton.Location = new Point(276, 382);
            mOkButton.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            mOkButton.Text = LanguageResources.GetString("OK");
            mOkButton.Click += OnOkClick;

            CancelButton = cancelButton;
            ClientSize = new Size(444, 417);
            Controls.AddRange(new Control[] { mSystemTree, mOkButton, cancelButton });
            ShowInTaskbar = false;
            StartPosition = FormStartPosition.CenterParent;
            Text = LanguageResources.GetString("ConvertSettingsFiles");
        }

        public string LastConvertPath { get; private set; }

        protected override void OnLoad(EventArgs e)
        {
            base.OnLoad(e);
            mModel = new ConvertFilesModel(mNodeHelpers, mDataFacade);
            mModel.Insert(mStorageProxy.Data);
            mSystemTree.Model = mModel;
            mSystemTree.ExpandAll();
            UpdateOKButtonAvailability();
        }

        private IEnumerable<DataFile> GetCheckedFiles()
        {
            return mModel == null ? Enumerable.Empty<DataFile>() : mModel.FlatList
                .Where(x => x is FileTLVElement && x.IsSelected == CheckState.Checked && x.Data != null && x.Data.Data is DataFile)
                .Select(x => x.Data.Data as DataFile);
        }

        private void UpdateOKButtonAvailability()
        {
            mOkButton.Enabled = GetCheckedFiles().Any();
        }

        private void OnOkClick(object sender, EventArgs e)
        {
            string dstPath = null;
            using (FolderBrowserDialog dialog = new FolderBrowserDialog())
            {
                dialog.ShowNewFolderButton = true;
                dialog.SelectedPath = LastConvertPath;
                if (dialog.ShowDialog(this) == DialogResult.OK)
                {
                    dstPath = dialog.SelectedPath;
                }
            }

            if (string.IsNullOrEmpty(dstPath))
            {
                return;
            }

            LastConvertPath = dstPath;
            List<ISettingsDocumentsConverter> converters = GetCheckedFiles().Select(CreateConverter).Where(c => c != null).ToList();
            using (ConvertDocumentsWorker worker = new ConvertDocumentsWorker(converters, dstPath))
            using (ProgressDialog progressDialog = ProgressDialog.Create(LanguageResources.GetString("ConvertSettingsFiles"),
                                                                         LanguageResources.GetString("ConvertSettingsFiles") + "...",
                                                                         BackgroundChoiceButtons.Cancel, worker, false))
            {
                progressDialog.Start(ServicesManager.Get<IApplicationController>().GetActiveForm());
            }
        }

        /// <summary>
        /// The converter of the file's protocol, aimed at its own device's type and model; none
        /// for a protocol whose conversion needs a target model chosen by hand.
        /// </summary>
        private ISettingsDocumentsConverter CreateConverter(DataFile file)
        {
            DataDevice device = file.GetFirstParentByType<DataDevice>();
            if (device == null)
            {
                return null;
            }

            switch ((ProtocolTypeEnum)file.ProtocolType)
            {
                case ProtocolTypeEnum.IEC103:
                    return new IEC103SettingsDocumentsConverter(device.Type, device.Model, LanguageResources.Language, file, mDataFacade, mFilesManager);
                case ProtocolTypeEnum.Courier:
                    return new CourierSettingsDocumentsConverter(device.Type, device.Model, device.Language, device.DataModel, file, mDataFacade, mFilesManager);
            }

            return null;
        }
    }
}
