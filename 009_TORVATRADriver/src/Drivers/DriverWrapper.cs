using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Xml.Linq;
using Melrovex.Common;
using Melrovex.Common.ServiceObjects;
using TORVATRA.Driver.Abstract;
using TORVATRA.Driver.Common;
using TORVATRA.Driver.Interface;
using TORVATRA.Driver.ServiceClasses;
using TORVATRA.Driver.ServiceSharedClasses;

namespace TORVATRA.Driver.Drivers
{
    /// <summary>
    /// The service's facade over the drivers: runs each operation the service creates on the driver that does it,
    /// chains the steps of installing, and records the end state and error messages in the status monitor.
    /// </summary>
    public class DriverWrapper
    {
        private readonly OperationStatusMonitor mStatusMonitor;

        private FolderDriver mFolderDriver;

        private Action mCancel;

        public DriverWrapper(OperationStatusMonitor statusMonitor)
        {
            mStatusMonitor = statusMonitor;
            LocalList = new List<IElement>();
        }

        /// <summary>
        /// The last list read from a remote server; a later listing of the same index reuses it.
        /// </summary>
        public static LatestRemoteOperationResult LatestRemoteOperationResult { get; set; }

        /// <summary>
        /// The installed data models, as the last local listing found them.
        /// </summary>
        public List<IElement> LocalList { get; private set; }

        /// <summary>
        /// Lists the models of a source (with their states against the installed ones); the operation ends then, or goes on
        /// with the step given.
        /// </summary>
        public void GetRemoteIndex(string operationId, string path, AuthData data, Action listed = null)
        {
            TORVATRAAuth.AuthObject = data;
            mFolderDriver = FolderDriver.Instance(mStatusMonitor, path);
            mFolderDriver.List = new List<IElement>();
            mFolderDriver.Listed += (s, e) => Next(operationId, e, listed);
            Run(operationId, mFolderDriver.Cancel, op => mFolderDriver.StartList(op, LocalList, DriverServiceSettings.CheckIndexVersion));
        }

        public void GetLocalIndex(string operationId, bool mustReloadIndex)
        {
            UserDriver userDriver = UserDriver.Instance(mStatusMonitor);
            userDriver.List = new List<IElement>();
            userDriver.Listed += (s, e) =>
            {
                if (e != null && e.Result)
                {
                    LocalList = userDriver.List;
                    mStatusMonitor.SetResultList(operationId, LocalList);
                }
                End(operationId, e);
            };
            Run(operationId, userDriver.Cancel, op => userDriver.StartList(op));
        }

        public void ExportDataModels(string operationId, List<IModelFile> devices, string path, bool isCompatibleWithV32)
        {
            UserDriver userDriver = UserDriver.Instance(mStatusMonitor);
            userDriver.CDMCreated += (s, e) => End(operationId, e);
            Run(operationId, userDriver.Cancel, op => userDriver.StartCreateCDM(op, devices, path, isCompatibleWithV32));
        }

        /// <summary>
        /// Downloads the models from the source listed last (with the selected languages; all when none are given),
        /// installs them into the data-model folders and lists the installed models again.
        /// </summary>
        public void InstallDataModels(string operationId, List<IModelFile> elementsToInstall, string mcdFileName, List<string> selectedLanguages, bool downloadByTemplate)
        {
            FolderDriver folderDriver = mFolderDriver;
            if (folderDriver == null)
            {
                End(operationId, new OperationEventArgs(new InvalidOperationException("No source listed"), false));
                return;
            }

            SelectLanguages.Languages = selectedLanguages;
            folderDriver.CompressedDMFileName = mcdFileName;
            bool allLanguages = selectedLanguages == null || selectedLanguages.Count == 0;

            // The handlers leave once run: the driver keeps them over later installs from the same listing.
            EventHandler<OperationEventArgs> downloadEnded = null;
            EventHandler<OperationEventArgs> installEnded = null;
            downloadEnded = (s, e) =>
            {
                folderDriver.EndDownloadEvent -= downloadEnded;
                if (e == null || e.Cancelled || !e.Result)
                {
                    End(operationId, e);
                    return;
                }
                List<IModelFile> downloaded = ((IEnumerable<IModelFile>)e.Data).ToList();
                Step(operationId, () => folderDriver.StartInstall(new OperationDescription { OperationId = operationId, StartProgress = 50, EndProgress = 90 }, downloaded));
            };
            installEnded = (s, e) =>
            {
                folderDriver.EndInstallEvent -= installEnded;
                if (e == null || e.Cancelled || !e.Result)
                {
                    End(operationId, e);
                    return;
                }
                UpdateLocalIndex(operationId, ((IEnumerable<IModelFile>)e.Data).ToList());
            };
            folderDriver.EndDownloadEvent += downloadEnded;
            folderDriver.EndInstallEvent += installEnded;
            Run(operationId, folderDriver.Cancel, op =>
            {
                op.EndProgress = 50;
                folderDriver.StartDownload(op, elementsToInstall, allLanguages);
            });
        }

        /// <summary>
        /// Lists the source a saved template names and installs the models of the template's index from it.
        /// </summary>
        public void InstallDataModelsFromTemplate(string operationId, string templateName)
        {
            Step(operationId, () => InstallFromTemplate(operationId, templateName));
        }

        private void InstallFromTemplate(string operationId, string templateName)
        {
            string templatePath = GetTemplatePath(templateName);
            XElement location = XDocument.Load(Path.Combine(templatePath, Commons.SourceFileName)).Root.Elements().First();
            HashSet<string> templateFiles = new HashSet<string>(
                XDocument.Load(Path.Combine(templatePath, Commons.IndexFileName)).Descendants()
                    .Select(x => (string)x.Attribute("FileSource")).Where(f => f != null),
                StringComparer.InvariantCultureIgnoreCase);

            TORVATRAAuth.AuthObject = GetRemoteCredentialsForTemplate(templateName).AuthObject;
            mFolderDriver = FolderDriver.Instance(mStatusMonitor, (string)location.Attribute("Location"));
            FolderDriver folderDriver = mFolderDriver;
            folderDriver.List = new List<IElement>();
            folderDriver.Listed += (s, e) =>
            {
                if (e == null || e.Cancelled || !e.Result)
                {
                    End(operationId, e);
                    return;
                }
                List<IModelFile> models = folderDriver.List.OfType<IType>().SelectMany(t => t.ModelFiles)
                    .Where(m => templateFiles.Contains(m.FileSource)).ToList();
                Step(operationId, () => InstallDataModels(operationId, models, null, null, true));
            };
            Run(operationId, folderDriver.Cancel, op =>
            {
                op.EndProgress = 20;
                folderDriver.StartList(op, LocalList);
            });
        }

        public void RemoveDataModels(string operationId, List<IModelFile> fileToUnistall, List<IModelFile> dependeciesToCheck)
        {
            UserDriver userDriver = UserDriver.Instance(mStatusMonitor);
            userDriver.Uninstalled += (s, e) =>
            {
                if (e == null || e.Cancelled || !e.Result)
                {
                    End(operationId, e);
                    return;
                }
                RefreshLocalList(operationId);
            };
            Run(operationId, userDriver.Cancel, op =>
            {
                op.EndProgress = 80;
                userDriver.StartUninstall(op, fileToUnistall, dependeciesToCheck);
            });
        }

        /// <summary>
        /// Reads the list of models a compressed data-models file (.cdm) holds; the operation ends then, or goes on with the
        /// step given.
        /// </summary>
        public void ImportDataModelsList(string operationId, string path, Action read = null)
        {
            mFolderDriver = FolderDriver.Instance(mStatusMonitor, Path.GetDirectoryName(Path.GetFullPath(path)));
            FolderDriver folderDriver = mFolderDriver;
            folderDriver.List = new List<IElement>();
            folderDriver.CompressedDMFileName = Path.GetFileName(path);
            folderDriver.EndReadCDMEvent += (s, e) =>
            {
                if (e != null && e.Result)
                {
                    mStatusMonitor.SetResultList(operationId, folderDriver.List);
                }
                Next(operationId, e, read);
            };
            Run(operationId, folderDriver.Cancel, op => folderDriver.StartReadCDM(op, Path.GetFileName(path), LocalList));
        }

        /// <summary>
        /// Studio's import: reads a data-models archive (.sdma) against the installed models and installs all it holds,
        /// as the wizard's import of a whole archive does.
        /// </summary>
        public void ImportStudioDataModelsList(string operationId, string path)
        {
            Run(operationId, UserDriver.Instance(mStatusMonitor).Cancel, op => RefreshLocalList(operationId, () => ImportDataModelsList(operationId, path, () =>
                InstallDataModels(operationId, Selected(mFolderDriver.List.OfType<IType>().SelectMany(t => t.ModelFiles.FindAll(Predicates.AllowToInstall()))), path, null, true))));
        }

        public string GetCurrentFolderDriverUserComment()
        {
            return mFolderDriver == null ? null : mFolderDriver.UserComment;
        }

        public string GetCurrentFolderDriverDescriptionVersion()
        {
            return mFolderDriver == null ? null : mFolderDriver.DescriptionVersion;
        }

        public void CreateDMsTemplate(string operationId, List<IModelFile> devices, SourceData sourceData, string templatePhisicalName)
        {
            UserDriver userDriver = UserDriver.Instance(mStatusMonitor);
            // The driver keeps template subscribers over Instance, so the handler leaves once run.
            EventHandler<OperationEventArgs> created = null;
            created = (s, e) =>
            {
                userDriver.DMsTemplateCreated -= created;
                End(operationId, e);
            };
            userDriver.DMsTemplateCreated += created;
            Run(operationId, userDriver.Cancel, op => userDriver.StartCreateDMsTemplate(op, devices, sourceData, templatePhisicalName));
        }

        public void IndexLocalDataModels(string operationId)
        {
            Index(operationId, FileIndexer.Instance(mStatusMonitor), false);
        }

        /// <summary>
        /// Indexes a tree to publish on a server: the index is also compressed, as the listing of a server reads it.
        /// </summary>
        public void IndexRemoteDataModels(string operationId, string path)
        {
            Index(operationId, FileIndexer.Instance(mStatusMonitor, path), true);
        }

        /// <summary>
        /// Lists the model files of the indexer's tree and writes them into its index file.
        /// </summary>
        private void Index(string operationId, FileIndexer fileIndexer, bool zipIndex)
        {
            fileIndexer.List = new List<IElement>();
            fileIndexer.Listed += (s, e) =>
            {
                if (e == null || e.Cancelled || !e.Result)
                {
                    End(operationId, e);
                    return;
                }
                string indexFile = Path.Combine(fileIndexer.Location, FileIndexer.IndexFileRelativePath);
                List<IElement> elements = ((IEnumerable<IElement>)e.Data).ToList();
                Step(operationId, () => fileIndexer.StartIndex(new OperationDescription { OperationId = operationId, StartProgress = 50, EndProgress = 100 },
                    indexFile, elements, Guid.NewGuid().ToString(), Properties.Settings.Default.ExportIndexVersion, zipIndex));
            };
            fileIndexer.Indexed += (s, e) => End(operationId, e);
            Run(operationId, fileIndexer.Cancel, op =>
            {
                op.EndProgress = 50;
                fileIndexer.StartList(op);
            });
        }

        public void ValidateServer(string operationId, string protocol, string urlToValidate, AuthData authData, bool askForCredentials)
        {
            TORVATRAAuth.AuthObject = authData;
            TORVATRAAuth.AskForAuth = askForCredentials;
            FileIndexer fileIndexer = FileIndexer.Instance(mStatusMonitor, urlToValidate);
            EventHandler<OperationEventArgs> handler = null;
            handler = (s, e) =>
            {
                fileIndexer.ServerValidated -= handler;
                End(operationId, e);
            };
            fileIndexer.ServerValidated += handler;
            Run(operationId, fileIndexer.Cancel, op => fileIndexer.StartValidateServer(op, protocol, urlToValidate));
        }

        public void CheckServerIndex(string operationId, string protocol, string urlToValidate, AuthData authData, bool askForCredentials)
        {
            TORVATRAAuth.AuthObject = authData;
            TORVATRAAuth.AskForAuth = askForCredentials;
            FileIndexer fileIndexer = FileIndexer.Instance(mStatusMonitor, urlToValidate);
            EventHandler<OperationEventArgs> handler = null;
            handler = (s, e) =>
            {
                fileIndexer.ServerIndexChecked -= handler;
                End(operationId, e);
            };
            fileIndexer.ServerIndexChecked += handler;
            Run(operationId, fileIndexer.Cancel, op => fileIndexer.StartCheckServerIndex(op, protocol, urlToValidate));
        }

        /// <summary>
        /// Studio's export: lists the installed models and exports those the devices take into an archive, with an empty
        /// comment (Studio asks for none).
        /// </summary>
        public void ExportStudioDataModels(string operationId, List<DeviceInfoObject> devicesInfo, string path)
        {
            UserDriver userDriver = UserDriver.Instance(mStatusMonitor);
            Run(operationId, userDriver.Cancel, op => RefreshLocalList(operationId, () =>
            {
                File.WriteAllText(Path.Combine(Path.Combine(userDriver.LocalPath, Commons.IndexPath), Properties.Settings.Default.CommentFileName), string.Empty);
                ExportDataModels(operationId, GetDevicesModelFiles(devicesInfo, LocalList), path, false);
            }));
        }

        /// <summary>
        /// Studio's update: lists the installed models and those of the data-model server, then installs the server's
        /// newer files of the models the devices take.
        /// </summary>
        public void UpdateStudioDataModels(string operationId, List<DeviceInfoObject> devicesInfo, string path, AuthData authObject)
        {
            Run(operationId, UserDriver.Instance(mStatusMonitor).Cancel, op => RefreshLocalList(operationId, () => GetRemoteIndex(operationId, path, authObject, () =>
                InstallDataModels(operationId, Selected(GetDevicesModelFiles(devicesInfo, mFolderDriver.List).FindAll(Predicates.ModelFileWithState(DataModelStateEnum.OutOfDate))), null, null, true))));
        }

        /// <summary>
        /// Marks the files to install as selected, as the wizard's choice does: a download takes the selected files only.
        /// </summary>
        private static List<IModelFile> Selected(IEnumerable<IModelFile> files)
        {
            List<IModelFile> selected = files.ToList();
            selected.ForEach(m => m.Selected = true);
            return selected;
        }

        /// <summary>
        /// The model files of a list that the devices take: the comparator of each device's protocol picks them by its
        /// model number.
        /// </summary>
        private static List<IModelFile> GetDevicesModelFiles(List<DeviceInfoObject> devicesInfo, List<IElement> models)
        {
            return devicesInfo.SelectMany(d => DataFacade.DataFacade.Instance.GetComparatorForType(d.DeviceTypeId).GetCompatibileModelFiles(models, d.ModelNumber))
                .Distinct().ToList();
        }

        public void CheckAccessToRemotePath(string operationId, string remotePath)
        {
            RemoteAccessDriver driver = RemoteAccessDriver.Instance(mStatusMonitor);
            driver.AccessChecked += (s, e) => End(operationId, e);
            Run(operationId, null, op => driver.StartCheckAccessToRemote(op, remotePath));
        }

        public void CheckAccessToRemotePath(string operationId, string path, AuthData authData)
        {
            RemoteAccessDriver driver = RemoteAccessDriver.Instance(mStatusMonitor);
            driver.AccessChecked += (s, e) => End(operationId, e);
            Run(operationId, null, op => driver.StartCheckAccessToRemote(op, path, authData));
        }

        public void SetServiceCredentials(string operationId, RemoteCredential credential, string remotePath)
        {
            RemoteAccessDriver driver = RemoteAccessDriver.Instance(mStatusMonitor);
            driver.EndSettingAccessCredentials += (s, e) => End(operationId, e);
            Run(operationId, null, op => driver.StartSetServiceCredentials(op, remotePath, credential));
        }

        public void CancelOperation(string operationId)
        {
            if (mCancel != null && mStatusMonitor.IsOperationRunning(operationId))
            {
                mCancel();
            }
        }

        /// <summary>
        /// The credentials a saved template keeps for its source (in its source file, encrypted).
        /// </summary>
        public RemoteCredential GetRemoteCredentialsForTemplate(string templateName)
        {
            XElement location = XDocument.Load(Path.Combine(GetTemplatePath(templateName), Commons.SourceFileName)).Root.Elements().First();
            RemoteCredential credential = new RemoteCredential { Path = (string)location.Attribute("Location") };
            if (location.Element("Token") != null)
            {
                credential.AuthObject = new OAuth2WithJWTData(Decrypt((string)location.Element("Token")));
            }
            else if (location.Element("Username") != null)
            {
                credential.AuthObject = new StdAuthData(Decrypt((string)location.Element("Username")), Decrypt((string)location.Element("Password")));
            }
            return credential;
        }

        private static string Decrypt(string text)
        {
            return string.IsNullOrEmpty(text) ? string.Empty : Encryption.Rijndael.Decrypt(text, Encryption.Rijndael.EncryptionMethod.AESProvider);
        }

        private static string GetTemplatePath(string templateName)
        {
            return Path.Combine(Path.Combine(Common.AppData.UserAppDataProductPath(), "Templates"), templateName);
        }

        /// <summary>
        /// Adds the installed models to the index of the installed models, then lists them again.
        /// </summary>
        private void UpdateLocalIndex(string operationId, List<IModelFile> installed)
        {
            UserDriver userDriver = UserDriver.Instance(mStatusMonitor);
            userDriver.List = LocalList;
            userDriver.Updated += (s, e) =>
            {
                if (e == null || e.Cancelled || !e.Result)
                {
                    End(operationId, e);
                    return;
                }
                RefreshLocalList(operationId);
            };
            Step(operationId, () => userDriver.StartUpdate(new OperationDescription { OperationId = operationId, StartProgress = 90, EndProgress = 95 }, installed));
        }

        /// <summary>
        /// Lists the installed models again; the operation ends then, or goes on with the step given.
        /// </summary>
        private void RefreshLocalList(string operationId, Action listed = null)
        {
            UserDriver userDriver = UserDriver.Instance(mStatusMonitor);
            userDriver.List = new List<IElement>();
            userDriver.Listed += (s, e) =>
            {
                if (e != null && e.Result)
                {
                    LocalList = userDriver.List;
                }
                Next(operationId, e, listed);
            };
            Step(operationId, () => userDriver.StartList(new OperationDescription { OperationId = operationId, StartProgress = 90, EndProgress = 100 }));
        }

        private void Run(string operationId, Action cancel, Action<OperationDescription> start)
        {
            mCancel = cancel;
            mStatusMonitor.SetOperationState(operationId, OperationState.Running);
            Step(operationId, () => start(new OperationDescription { OperationId = operationId, StartProgress = 0, EndProgress = 100 }));
        }

        /// <summary>
        /// Starts an operation or its next step; a step that cannot start ends the operation with its error.
        /// </summary>
        private void Step(string operationId, Action start)
        {
            try
            {
                start();
            }
            catch (Exception ex)
            {
                End(operationId, new OperationEventArgs(ex, false));
            }
        }

        /// <summary>
        /// Goes on with the next step when the step that raised e ended well; else, or when no step follows, ends the operation.
        /// </summary>
        private void Next(string operationId, OperationEventArgs e, Action next)
        {
            if (next == null || e == null || e.Cancelled || !e.Result)
            {
                End(operationId, e);
                return;
            }
            Step(operationId, next);
        }

        private void End(string operationId, OperationEventArgs e)
        {
            if (e == null || e.Cancelled)
            {
                mStatusMonitor.SetOperationState(operationId, OperationState.FinishedWithRequiredCancel);
                return;
            }

            Exception error = e.Data as Exception;
            if (error != null)
            {
                mStatusMonitor.AddMessage(operationId, new ServiceMessage(error, ServiceMessageImportance.Error));
            }
            mStatusMonitor.SetProgress(operationId, 100);
            mStatusMonitor.SetOperationState(operationId, e.Result ? OperationState.FinishedWithSuccess : OperationState.FinishedWithError);
        }
    }
}
