/*
 * Exports a device settings file to a chosen output file in CSV, Cape, XRIO, TXT, XLS or XML form,
 * as a background operation. OnDoWork first runs the file-attribute verifiers on the output path;
 * their OnVerified handlers build up an error message and clear a shared flag. Only if that check
 * passes does it load the settings file through the protocol's driver manager, fill
 * ExporterProperties from the file and its parent device, and pass them to a format-specific
 * exporter. The current exporter is held under a lock so that cancellation can reach it from
 * another thread. Success or failure is reported through Succeeded, StatusErrorId and
 * ChangeMessage rather than through exceptions.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.IO;
using System.Text;

using Melrovex.Globalization;

using Studio.Data.Driver;
using Studio.Data.Driver.File;
using Studio.Data.Driver.File.Iec103;
using Studio.Data.Facade.Settings.Export;
using Studio.Data.Facade.Settings.Export.Txt;
using Studio.Data.Facade.Settings.Export.Xls;
using Studio.Data.Facade.Settings.Export.XmlBased.Xml;
using Studio.Data.Facade.Settings.Export.XmlBased.Xrio;
using Studio.Data.Facade.Verification;
using Studio.Data.Library;
using Studio.Data.Model;
using Studio.Data.Model.Configuration;
using Studio.Logger;
using AbstractExporter = Studio.Data.Facade.Settings.Export.AbstractExporter;

namespace Studio.Data.Facade.Workers {
    /// <summary>
    /// The worker is built for one output path and format. The constructor calls SetExporter(null),
    /// so no exporter is set until Export runs.
    /// </summary>
    public class ExportSettingsFileWorker : BackgroundOperation, IVerifiesOutputFilesAttributes {
        private IFileProxy mProxy;
        private IDataFacade mDataFacade;
        private string mPath;
        private ExportFormat mFormat;
        private bool mExportReadOnlySettings;
        private bool mExportHiddenSettings;
        private bool mIsHexadecimalAddress;
        private AbstractExporter mExporter;
        private readonly object mExporterSync = new object();
        /// <summary>
        /// Created again by each VerifyOutputFile call, before any verifier runs, because the three
        /// OnVerified handlers append to it. If a verifier raised its event before this was
        /// created, the append would throw.
        /// </summary>
        private StringBuilder mAttributeErrorMessage;
        /// <summary>
        /// Set to true at the start of verification and cleared by any failing verifier. OnDoWork
        /// exports only while it stays true.
        /// </summary>
        private bool mOutputFileNoAttributeErrors;
        /// <summary>
        /// This field has no initializer and no constructor assignment, so it keeps the int default
        /// of 0. The Courier lookup therefore matches column 0, row 17.
        /// </summary>
        private readonly int CourierDeviceSoftwareVersionSettingColumnNumber;        
        private readonly string Iec103DeviceSoftwareVersionSettingName = "Software version";
        private readonly string ModbusDeviceSoftwareVersionSettingName = "Software version";

        private readonly int CourierDeviceSoftwareVersionSettingRowNumber = 17;
        /// <summary>
        /// These three strings go into ExporterProperties.DeviceRelayType, chosen by the device
        /// protocol. They are not looked up as setting names.
        /// </summary>
        private readonly string Iec103DeviceRelayTypeSettingName = "IEC60870-103";
        private readonly string ModbusDeviceRelayTypeSettingName = "MODBUS";
        private readonly string CourierDeviceRelayTypeSettingName = "COURIER";
        private IFileAttributesVerifier[] mFileAttributesVerifiers;

        /// <summary>
        /// The getter returns a shallow copy of the array, so callers cannot reorder the worker's
        /// own array. A replacement array set here is used as given. The OnVerified handlers are
        /// attached only to the three verifiers built in the constructor, so a replacement
        /// verifier's failure does not block the export.
        /// </summary>
        public IFileAttributesVerifier[] FileAttributesVerifiers {
            get {
                if(this.mFileAttributesVerifiers != null) {
                    return (this.mFileAttributesVerifiers.Clone() as IFileAttributesVerifier[]);
                }
                return null;
            }
            set {
                this.mFileAttributesVerifiers = value;
            }
        }

        #region constructors
        public ExportSettingsFileWorker(IDataFacade dataFacade,
            IFileProxy fileProxy, string path,
            ExportFormat format,
            bool bExportReadOnly, bool bExportHidden,
            bool bIsHexadecimalAddress) {
                this.mDataFacade = dataFacade;
                this.mProxy = fileProxy;
                this.mPath = path;
                this.mFormat = format;
                this.mExportReadOnlySettings = bExportReadOnly;
                this.mExportHiddenSettings = bExportHidden;
                this.mIsHexadecimalAddress = bIsHexadecimalAddress;

                this.SetExporter(null);
                // The handlers are attached by index, so entries 0, 1 and 2 must stay the
                // read-only, hidden and system verifiers in that order.
                this.mFileAttributesVerifiers = new IFileAttributesVerifier[] {
                    new NotReadOnlyVerifier(),
                    new NotHiddenVerifier(),
                    new NotSystemVerifier()
                };
                this.mFileAttributesVerifiers[0].OnVerified += this.OnNotReadOnlyFileVerified;
                this.mFileAttributesVerifiers[1].OnVerified += this.OnNotHiddenFileVerified;
                this.mFileAttributesVerifiers[2].OnVerified += this.OnNotSystemFileVerified;
        }

        /// <summary>
        /// Each of these handlers adds one line to the error message when its check fails. With
        /// read-only and hidden failing, for example, the text is the CannotWriteFile string, a
        /// colon, then the FileIsReadOnly and FileIsHidden strings on separate lines.
        /// </summary>
        private void OnNotReadOnlyFileVerified(object sender, VerificationEventArgs args) {
            if(args.VerificationFailed == true) {
                this.mOutputFileNoAttributeErrors = false;
                this.mAttributeErrorMessage.AppendLine();
                this.mAttributeErrorMessage.Append(LanguageResources.GetString("FileIsReadOnly"));
            }
        }

        private void OnNotHiddenFileVerified(object sender, VerificationEventArgs args) {
            if(args.VerificationFailed == true) {
                this.mOutputFileNoAttributeErrors = false;
                this.mAttributeErrorMessage.AppendLine();
                this.mAttributeErrorMessage.Append(LanguageResources.GetString("FileIsHidden"));
            }
        }

        private void OnNotSystemFileVerified(object sender, VerificationEventArgs args) {
            if(args.VerificationFailed == true) {
                this.mOutputFileNoAttributeErrors = false;
                this.mAttributeErrorMessage.AppendLine();
                this.mAttributeErrorMessage.Append(LanguageResources.GetString("FileIsSystem"));
            }
        }

        #endregion

        #region protected methods

        /// <summary>
        /// The export runs only when verification leaves both Succeeded and the attribute flag
        /// true. Any exception is logged and turned into the "ExportFailed" status instead of being
        /// thrown. The base OnDoWork is always called last, from the finally block.
        /// </summary>
        protected override void OnDoWork(DoWorkEventArgs e) {
            try {
                this.VerifyOutputFile();
                if(this.Succeeded == true && true == this.mOutputFileNoAttributeErrors) {
                    this.ExportSettingsFile2OutputFile();
                }
            } catch(Exception ex) {
                //ExportSettingsFileWorker is quite universal backgroundworker used by verious different forms, thus, events onstatuschanged are used for output
                //not conventional try/trow/catch
                EventLogger.Instance.WriteException(ex);
                this.Succeeded = false;
                this.StatusErrorId = "ExportFailed";
            } finally {
                base.OnDoWork(e);
            }
        }

        /// <summary>
        /// Run worker completed
        /// </summary>
        /// <param name="e"></param>
        protected override void OnRunWorkerCompleted(RunWorkerCompletedEventArgs e) {
            try {
                // The success id is set on every completion. Clearing the exporter here means a
                // later CancelExport has nothing to cancel.
                this.StatusSuccessId = "ExportSuccessful";
                this.SetExporter(null);
            } finally {
                base.OnRunWorkerCompleted(e);
            }
        }

        /// <summary>
        /// This turns the file's progress into a percentage. For example, 30 of 120 gives
        /// 30*100/120 = 25. Reports are dropped once the worker is no longer busy.
        /// </summary>
        private void OnFileSettingsProgressChanged(object sender, AProgressMonitorEventArgs e) {
            if(this.IsBusy) {
                this.ReportProgress((e.ProgressCurrent * 100) / e.ProgressMax);
            }
        }

        /// <summary>
        /// This resolves the proxy's file into an AFileSetting. It finds the parent device and
        /// folder of the proxy's element, then asks the driver manager for that protocol to wrap
        /// the file at the proxy path. It returns null and sets Succeeded to false when no wrapper
        /// exists, when the wrapper is some other type, or when an XRIO export is not allowed.
        /// </summary>
        private AFileSetting GetSettingsFile() {
            DataDevice deviceAsParent = ((AbstractElement)(this.mProxy.TypedData)).GetFirstParentByType<DataDevice>();
            DataFileFolder folderAsParent = ((AbstractElement)(this.mProxy.TypedData)).GetFirstParentByType<DataFileFolder>();

            object wrapperObject = this.mDataFacade.Drivers.GetManager(this.mProxy.TypedData.ProtocolType).GetFileWrapper(this.mProxy.Path, deviceAsParent, (FileFolderEnum)folderAsParent.FolderTypeId, true);
            if(wrapperObject == null) {
                this.ChangeMessage(string.Format(LanguageResources.GetString("FileXDoesNotExist"), mProxy.Name));
                this.Succeeded = false;
                return null;
            }
            AFileSetting settingsFile = wrapperObject as AFileSetting;
            // A wrapper of the wrong type is disposed, if it is disposable, before the error is
            // reported, because the caller only receives null.
            if(settingsFile == null) {
                System.IDisposable disposable = wrapperObject as System.IDisposable;
                if(disposable != null) {
                    disposable.Dispose();
                }
                this.ChangeMessage(string.Format(LanguageResources.GetString("FileXDoesNotExist"), mProxy.Name));
                this.Succeeded = false;
                return null;
            }

            // An XRIO export goes ahead only when one of the device's available settings languages
            // contains the upper-cased English name of the parent culture of LCID 2057. The match
            // is a case-insensitive substring check. On a match, the file is switched to that
            // language before it is read.
            if(this.mFormat == ExportFormat.Xrio) {
                ReadOnlyCollection<string> languages = this.mDataFacade.GetAvailableLanguages(deviceAsParent.ProtocolType, (int)FileFolderEnum.Settings, deviceAsParent.Type, deviceAsParent.Model);
                bool languageIsAllowed = false;
                string englishLanguage = System.Globalization.CultureInfo.GetCultureInfo(2057).Parent.EnglishName.ToUpper();
                foreach(string language in languages) {

                    if (language.ToUpper().Contains(englishLanguage)){
                       languageIsAllowed = true;
                    }
                }

                if (languageIsAllowed) {
                    this.SetEnglishLanguageForExportedFile((ProtocolTypeEnum)deviceAsParent.ProtocolType, settingsFile);
                } else {
                    string errorMessage = string.Format("{0} {1}.", LanguageResources.GetString("XrioExportCanBePerformedInEnglishOnly"), LanguageResources.GetString("PleaseUseTheTORVATRAToObtainADataModel"));
                    this.ChangeMessage(errorMessage);
                    settingsFile = null;
                    this.Succeeded = false;
                }
            }

            return settingsFile;
        }

        /// <summary>
        /// All verifiers run even after one has failed, so the message lists every failing
        /// attribute. The flag and the builder are reset first, so each run starts clean.
        /// </summary>
        private void VerifyOutputFile() {
            ReadOnlyCollection<IFileAttributesVerifier> allVerifiers = Array.AsReadOnly(this.mFileAttributesVerifiers);

            this.mOutputFileNoAttributeErrors = true;

            this.mAttributeErrorMessage = new StringBuilder(LanguageResources.GetString("CannotWriteFile"));
            this.mAttributeErrorMessage.Append(":");
            if(allVerifiers != null) {
                foreach(IFileAttributesVerifier verifier in allVerifiers) {
                    verifier.Verify(this.mPath);
                }
                if(this.mOutputFileNoAttributeErrors == false) {
                    this.ChangeMessage(this.mAttributeErrorMessage.ToString());
                    this.Succeeded = false;
                }
            }
        }

        /// <summary>
        /// The using block disposes the settings file on every return path, including after
        /// cancellation and a failed read. The order of steps is: read the file, check for
        /// cancellation, build the properties, check for cancellation again, then export.
        /// </summary>
        private void ExportSettingsFile2OutputFile() {
            using(AFileSetting settingsFile = this.GetSettingsFile()) {
                if(settingsFile == null) {
                    return;
                }

                this.ChangeMessage(LanguageResources.GetString("Open") + "...");
                // The progress and cancel handlers are attached only for the duration of Read and
                // are detached right after it. Cancellation during the export itself reaches the
                // exporter through CancelExport instead.
                settingsFile.ProgressChanged += this.OnFileSettingsProgressChanged;
                this.OperationCanceled += settingsFile.ActionCanceled;

                bool isSettingFileLoaded = settingsFile.Read() == (int)ReturnValue.OK;
                settingsFile.ProgressChanged -= this.OnFileSettingsProgressChanged;
                this.OperationCanceled -= settingsFile.ActionCanceled;
                if(!isSettingFileLoaded) {
                    this.ChangeMessage(LanguageResources.GetString("CannotReadFile"));
                    this.Succeeded = false;
                    this.StatusErrorId = "CannotReadFile";
                    return;
                }

                if(this.Canceled) {
                    return;
                }

                this.ChangeMessage(LanguageResources.GetString("ExportSettingsFile") + "...");

                ExporterProperties properties = new ExporterProperties();
                properties.OutputFilePath = this.mPath;

                properties.ExportHidden = this.mExportHiddenSettings;
                properties.ExportReadonly = this.mExportReadOnlySettings;
                properties.HexadecimalAddressFormat = this.mIsHexadecimalAddress;
                properties.SettingsFile = settingsFile;


                // Device details are filled in only when both a parent folder and a parent device
                // are found. Otherwise the properties keep their defaults, and deviceAsParent
                // stays null for the format switch below.
                DataDevice deviceAsParent = null;
                DataFileFolder folderAsParent = ((AbstractElement)(this.mProxy.TypedData)).GetFirstParentByType<DataFileFolder>();
                if(folderAsParent != null) {
                    deviceAsParent = ((AbstractElement)(folderAsParent)).GetFirstParentByType<DataDevice>();
                    if(deviceAsParent != null) {
                        properties.ProtocolType = (ProtocolTypeEnum)deviceAsParent.ProtocolType;
                        // The software version is read from the settings that have just been
                        // loaded, so this step must come after Read.
                        properties.DeviceSoftwareVersion = this.GetDeviceSoftwareVersion(properties.ProtocolType, settingsFile);
                        properties.DeviceModel = deviceAsParent.Model;
                        properties.DeviceFullModel = deviceAsParent.PresentedModel;
                        properties.DeviceSerialNumber = deviceAsParent.Serial;
                        properties.DeviceType = deviceAsParent.Type;
                        properties.DeviceDataModel = deviceAsParent.DataModel;
                        switch (properties.ProtocolType) {
                            case ProtocolTypeEnum.COURIER:
                                properties.DeviceRelayType = this.CourierDeviceRelayTypeSettingName;
                                break;
                            case ProtocolTypeEnum.IEC103:
                                properties.DeviceRelayType = this.Iec103DeviceRelayTypeSettingName;
                                break;
                            case ProtocolTypeEnum.MODBUS:
                                properties.DeviceRelayType = this.ModbusDeviceRelayTypeSettingName;
                                break;
                        }
                    }
                }

                if(this.Canceled) {
                    return;
                }

                try {
                    // Each case stores the exporter's result in Succeeded. A format not listed
                    // falls to default and leaves Succeeded as it was before the export.
                    switch(this.mFormat) {
                        case ExportFormat.Csv:
                            this.Succeeded = this.ExportToCsvFormat(properties, deviceAsParent);
                            break;
                        case ExportFormat.Xrio:
                            this.Succeeded = this.Export(new XrioExporter(properties));
                            break;
                        case ExportFormat.Cape:
                            this.Succeeded = this.ExportToCapeFormat(properties, deviceAsParent);
                            break;
                        case ExportFormat.Txt:
                            this.Succeeded = this.Export(new TxtExporter(properties));
                            break;
                        case ExportFormat.Xls:
                            this.Succeeded = this.Export(new XlsExporter(properties));
                            break;
                        case ExportFormat.Xml:
                            bool isIec103 = deviceAsParent.ProtocolType == (int)ProtocolTypeEnum.IEC103 ? true : false;
                            this.Succeeded = this.Export(new XmlExporter(properties, isIec103));
                            break;
                        default:
                            break;
                    }
                } catch (Exception e) {
                    EventLogger.Instance.WriteException(e);
                    this.Succeeded = false;
                }

                if(this.Succeeded == false) {
                    this.StatusErrorId = "ExportFailed";
                }
                return;
            }
        }

        /// <summary>
        /// The status id is set before the exporter is told to stop. The base handler runs last.
        /// </summary>
        protected override void OnRunWorkerCanceled() {
            this.StatusErrorId = "ExportCancelled";
            this.CancelExport();
            base.OnRunWorkerCanceled();
        }

        /// <summary>
        /// This takes the same lock as SetExporter, so a cancel from another thread sees either no
        /// exporter or a fully assigned one.
        /// </summary>
        private void CancelExport() {
            lock(this.mExporterSync) {
                if(this.mExporter != null) {
                    this.mExporter.CancelOperation();
                }
            }
        }

        /// <summary>
        /// The exporter is published through SetExporter before Export starts, so CancelExport can
        /// reach it while the export is still running.
        /// </summary>
        private bool Export(AbstractExporter exporter) {
            this.SetExporter(exporter);
            exporter.ExportWarning += this.ChangeMessage;
            bool isSuccess = exporter.Export();
            exporter.ExportWarning += this.ChangeMessage;
            return isSuccess;
        }

        /// <summary>
        /// When given a non-null exporter, this also routes its progress to ReportProgress. Passing
        /// null only clears the reference.
        /// </summary>
        private void SetExporter(AbstractExporter newExporter) {
            lock (this.mExporterSync) {
                this.mExporter = newExporter;
                if (this.mExporter != null) {
                    this.mExporter.ProgressChanged += this.ReportProgress;
                }
            }
        }
        
        private bool ExportToCapeFormat(ExporterProperties properties, DataDevice device) {
            return this.ExportToCsvCapeFormat(properties, device, false);
        }

        private bool ExportToCsvFormat(ExporterProperties properties, DataDevice device) {
            return this.ExportToCsvCapeFormat(properties, device, true);
        }

        /// <summary>
        /// The same CAPE writer serves both formats; csvFormat is true for CSV and false for Cape.
        /// The output path is split into a folder and a file name. Cancellation is forwarded to the
        /// writer only while its Export call runs.
        /// </summary>
        private bool ExportToCsvCapeFormat(ExporterProperties properties, DataDevice device, bool csvFormat) {
            AFileSettings2CAPE file = new AFileSettings2CAPE(device, properties.SettingsFile, properties.ExportReadonly, properties.ExportHidden, csvFormat, properties.HexadecimalAddressFormat);

            file.FilePath = Path.GetDirectoryName(properties.OutputFilePath);
            file.FileName = Path.GetFileName(properties.OutputFilePath);

            OperationCanceled += file.ActionCanceled;
            bool isfileExported = file.Export();
            OperationCanceled -= file.ActionCanceled;

            return isfileExported;
        }

        /// <summary>
        /// The software version is taken from different places by protocol. Courier uses a setting
        /// at a fixed column and row, while IEC 103 and Modbus use the setting named "Software
        /// version". Any other protocol gives an empty string.
        /// </summary>
        private string GetDeviceSoftwareVersion(ProtocolTypeEnum protocol, AFileSetting settingsFile) {

                switch(protocol) {
                    case ProtocolTypeEnum.COURIER:
                        return this.FindSettingValue(settingsFile, this.CourierDeviceSoftwareVersionSettingColumnNumber, this.CourierDeviceSoftwareVersionSettingRowNumber);
                    case ProtocolTypeEnum.IEC103:
                        return this.FindSettingValue(settingsFile, this.Iec103DeviceSoftwareVersionSettingName);
                    case ProtocolTypeEnum.MODBUS:
                        return this.FindSettingValue(settingsFile, this.ModbusDeviceSoftwareVersionSettingName);
                }

            return string.Empty;
        }

        /// <summary>
        /// This searches depth-first through the top-level elements and returns the first non-empty
        /// value found at the given position. A matching setting with an empty value counts as not
        /// found, and the search goes on.
        /// </summary>
        private string FindSettingValue(AFileSetting settingsFile, int column, int row) {
            string settingValue = string.Empty;
            for (int i = 0; i < settingsFile.SettingsCollection.Count; i++) {
                ISettingElement setting = settingsFile.SettingsCollection.GetChild(i);
             
                settingValue = this.SearchElement(setting, column, row);
                if (string.IsNullOrEmpty(settingValue) == false) {
                    break;
                }
            }

            return settingValue;
        }

        /// <summary>
        /// Groups are searched recursively through SearchGroup. A leaf matches only when it is an
        /// ISetting whose Column and Row both equal the arguments.
        /// </summary>
        private string SearchElement(ISettingElement settingElement, int column, int row) {
            if(settingElement == null) {
                return string.Empty;
            }

            string settingValue = string.Empty;

            if(settingElement.IsGroup == true) {
                settingValue = this.SearchGroup(settingElement, column, row);
            }else {
                ISetting setting = settingElement as ISetting;
                    if (setting != null && setting.Column == column && setting.Row == row) {
                        settingValue = setting.Value;
                    }
            }
            return settingValue;
        }

        /// <summary>
        /// An element flagged as a group that is not an ASettingsGroup yields an empty string, and
        /// its children are skipped.
        /// </summary>
        private string SearchGroup(ISettingElement settingElement, int column, int row) {
            ASettingsGroup group = settingElement as ASettingsGroup;
            if(group == null) {
                return string.Empty;
            }

            string settingValue = string.Empty;

            for(int i = 0; i < group.Count; i++) {
                settingValue = this.SearchElement(group.GetChild(i), column, row);
                if (string.IsNullOrEmpty(settingValue) == false) {
                    break;
                }
            }

            return settingValue;
        }

        /// <summary>
        /// This is the name-based twin of the column/row search. It has the same depth-first order
        /// and the same rule that the first non-empty value wins.
        /// </summary>
        private string FindSettingValue(AFileSetting settingsFile, string settingName) {
            string settingValue = string.Empty;
            for (int i = 0; i < settingsFile.SettingsCollection.Count; i++) {
                ISettingElement setting = settingsFile.SettingsCollection.GetChild(i);
             
                settingValue = this.SearchElement(setting, settingName);
                if (string.IsNullOrEmpty(settingValue) == false) {
                    break;
                }
            }
            return settingValue;
        }

        private string SearchElement(ISettingElement settingElement, string settingName) {
            if(settingElement == null) {
                return string.Empty;
            }

            string settingValue = string.Empty;

            if(settingElement.IsGroup == true) {
                settingValue = this.SearchGroup(settingElement, settingName);
            }else {
                ISetting setting = settingElement as ISetting;
                    // Only the setting's name is trimmed. The comparison is ordinal and
                    // case-sensitive, so "Software version " matches but "software version" does
                    // not.
                    if (setting != null && string.Equals(setting.Name.Trim(), settingName))
                    {
                        settingValue = setting.Value;
                    }
            }
            return settingValue;
        }

        private string SearchGroup(ISettingElement settingElement, string settingName) {
            ASettingsGroup group = settingElement as ASettingsGroup;
            if(group == null) {
                return string.Empty;
            }

            string settingValue = string.Empty;

            for(int i = 0; i < group.Count; i++) {
                settingValue = this.SearchElement(group.GetChild(i), settingName);
                if (string.IsNullOrEmpty(settingValue) == false) {
                    break;
                }
            }

            return settingValue;
        }

        /// <summary>
        /// COURIER and MODBUS files take the language through the Language property. IEC 103 files
        /// take it through SetLanguage, and only when the file is an AIec103File. Other protocols
        /// are left unchanged.
        /// </summary>
        private void SetEnglishLanguageForExportedFile(ProtocolTypeEnum protocolType, AFileSetting settingsFile) {
            string englishLanguage = System.Globalization.CultureInfo.GetCultureInfo(2057).Parent.EnglishName.ToUpper();
            switch(protocolType) {
                case ProtocolTypeEnum.COURIER:
                case ProtocolTypeEnum.MODBUS:
                    settingsFile.Language = englishLanguage;
                    break;
                case ProtocolTypeEnum.IEC103:
                    AIec103File iec103SettingsFile = settingsFile as AIec103File;
                    if (iec103SettingsFile != null) {
                        iec103SettingsFile.SetLanguage(englishLanguage);
                    }
                    break;
            }
        }

        #endregion
    }
}
