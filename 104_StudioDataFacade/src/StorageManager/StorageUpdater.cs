/*
 * Applies follow-up migrations to a storage after its database has been converted, choosing them
 * by the version string the database had before conversion. Older versions fall into cases that
 * run more steps, in a fixed order, and a null or unlisted version runs none. Each step reloads
 * the whole tree through GetSystemStructure and walks its DataDevice elements, filtering them by
 * protocol type and device flags. It then extends or trims folder filters, adds folders prepared
 * by a driver manager, or deletes files and folders. All changes go back through StorageManager,
 * so each step sees what the earlier steps wrote.
 */
using Studio.Data.Driver;
using Studio.Data.Library.Container;
using Studio.Data.Library.Storage;
using Studio.Data.Model;
using Studio.Data.Model.Exceptions;
using Studio.Data.Model.Configuration;
using System;
using System.Linq;

namespace Studio.Data.Facade.StorageManager
{
    internal class StorageUpdater
    {
        /// <summary>
        /// drivers supplies the per-protocol driver managers that some steps use to compute data
        /// model names or to prepare port folders.
        /// </summary>
        internal static void UpdateConvertedDatabase(StorageManager storageManager, String preConvertVersion, DriverCollection drivers) {
            if (preConvertVersion == null) return;


            // Order within a case matters. The SFD support step appends .sfd to type 2 folders of
            // every IEC103 device, and the later removal step strips it again from the non-S30
            // ones, so after both steps only S30 devices keep the .sfd filter.
            switch (preConvertVersion) {
                case "3.0.802.1901":
                case "3.1.807.0201":
                case "3.1.808.2702":
                case "3.1.811.2601":
                case "11.10.3.1":
                case "11.10.5.1":
                case "11.12.30.1":
                    DoPostConvertTasksPx30ExtPlatform(storageManager, drivers);
                    DoPostConvertTasksPx40CALVITEC(storageManager, drivers);
                    DoPostConvertTasksSupportForSFDFiles(storageManager, drivers);
                    DoPostConvertTasksPx30CALVITEC(storageManager, drivers);
                    DoPostConvertTasksRemoveSFDForPx30(storageManager, drivers);
                    break;
                case "12.7.16.1":
                    DoPostConvertTasksPx40CALVITEC(storageManager, drivers);
                    DoPostConvertTasksSupportForSFDFiles(storageManager, drivers);
                    DoPostConvertTasksPx30CALVITEC(storageManager, drivers);
                    DoPostConvertTasksRemoveSFDForPx30(storageManager, drivers);
                    break;
                case "13.3.21.1":
                    DoPostConvertTasksPx40CALVITEC(storageManager, drivers);
                    DoPostConvertTasksSupportForSFDFiles(storageManager, drivers);
                    DoPostConvertTasksRemoveMenuTextsForPG89(storageManager, drivers);
                    DoPostConvertTasksPx30CALVITEC(storageManager, drivers);
                    DoPostConvertTasksRemoveSFDForPx30(storageManager, drivers);
                    break;
                case "13.9.30.1":
                    DoPostConvertTasksSupportForSFDFiles(storageManager, drivers);
                    DoPostConvertTasksRemoveMenuTextsForPG89(storageManager, drivers);
                    DoPostConvertTasksPx30CALVITEC(storageManager, drivers);
                    DoPostConvertTasksRemoveSFDForPx30(storageManager, drivers);
                    break;
                case "14.3.25.1":
                case "14.8.1.1":
                    DoPostConvertTasksPx30CALVITEC(storageManager, drivers);
                    DoPostConvertTasksRemoveSFDForPx30(storageManager, drivers);
                    break;
                case "18.3.5.1":
                    DoPostConvertTasksRemoveSFDForPx30(storageManager, drivers);
                    break;
                // The last two cases each run a single filter extension step that no other case
                // runs.
                case "19.11.27.1":
                    DoPostConvertTasksMeasurementsFolderFilterExtendWithCSV(storageManager, drivers);
                    break;
                case "22.11.21.1":
                    DoPostConvertTasksSettingsFolderFilterExtendWithTXTForPx30(storageManager, drivers);
                    break;
            }
        }

        /// <summary>
        /// Any Px30/S40 device with extended platform enabled needs to have
        /// all the Px30 Devices added to the folder. You can add all the
        /// devices that have extended platform down here to refresh their
        /// folders and its contents
        /// </summary>
        /// <param name="manager"></param>
        /// <param name="drivers"></param>
        private static void DoPostConvertTasksPx30ExtPlatform(StorageManager manager, DriverCollection drivers) {
            // Reloads the full tree from the database, which discards the elements loaded by any
            // earlier step, and collects every device in it.
            DataDevice[] devices = (manager.GetSystemStructure() as DataStorage).GetAllChildrenByType<DataDevice>();
            IDriverManager driverManager = drivers.GetManager((int)ProtocolTypeEnum.IEC103);
            foreach (var device in devices) {
                if (device.ProtocolType == (int)ProtocolTypeEnum.IEC103) {
                    // The lookup key is Type, a spaced hyphen and Model; for example, Type "A" and
                    // Model "B" give "A - B".
                    string deviceTotalString = device.Type + " - " + device.Model;
                    device.ExpectedDatamodelName = driverManager.GetExpectedDataModelFilename(deviceTotalString);
                    // The device is passed as both shadow and element, so the names always match.
                    // No rename happens, and only the database record is updated; the same holds
                    // for every UpdateElement call in this class.
                    manager.UpdateElement(device, device);
                    if (device.ExtendedPlatform) {
                        foreach (DataFileFolder fileFolder in device.GetAllChildrenByType<DataFileFolder>()) {
                            // Folders of type 7 on extended-platform devices get three patterns,
                            // each appended only when its text is missing. For example, a filter
                            // of *.set becomes *.set;*.bbt;*.bmf;*.bcs.
                            if (fileFolder.FolderTypeId == 7) {
                                if (!fileFolder.Filter.Contains("*.bbt")) {
                                    fileFolder.Filter += ";*.bbt";
                                }
                                if (!fileFolder.Filter.Contains("*.bmf")) {
                                    fileFolder.Filter += ";*.bmf";
                                }
                                if (!fileFolder.Filter.Contains("*.bcs")) {
                                    fileFolder.Filter += ";*.bcs";
                                }
                                manager.UpdateElement(fileFolder, fileFolder);
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Any Px30/S40 DJV device needs to have the IEC61850 folder added. You can add all the DJV devices down here
        /// </summary>
        /// <param name="manager"></param>
        /// <param name="drivers"></param>
        private static void DoPostConvertTasksPx40CALVITEC(StorageManager manager, DriverCollection drivers) {
            // Only IEC61850 devices are considered. Unlike the Px30 step, this one does not look
            // for an existing type 14 folder before inserting.
            DataDevice[] devices = (manager.GetSystemStructure() as DataStorage).GetAllChildrenByType<DataDevice>();
            IDriverManager driverManager = drivers.GetManager((int)ProtocolTypeEnum.IEC61850);
            foreach (var device in devices) {
                if (device.ProtocolType == (int)ProtocolTypeEnum.IEC61850) {
                    var ports = device.GetAllChildrenByType<DataDevicePort>();
                    // The driver manager prepares folders for the first port only. Each prepared
                    // folder of type 14 sets edition mode 1 on the device, is added to the port's
                    // collection and has a clone written to database and disk.
                    foreach (DataFileFolder iec61850Folder in driverManager.PrepareDevicePortFolders(ports[0])) {
                        if (iec61850Folder.FolderTypeId == 14) {
                            device.IEC61850EditionMode = 1;
                            manager.UpdateElement(device, device);
                            ports[0].Elements.Add(iec61850Folder);
                            // InsertElement receives the clone, so the prepared folder object
                            // already in the port's collection is not the one the adapters write.
                            manager.InsertElement(iec61850Folder.Clone() as IElement, ports[0]);
                        }
                    }
                }
            }
        }

        /// <summary>
        /// This method will add the new file type SFD to existing devices
        /// </summary>
        /// <param name="manager"></param>
        /// <param name="drivers"></param>
        private static void DoPostConvertTasksSupportForSFDFiles(StorageManager manager, DriverCollection drivers) {
            DataDevice[] devices = (manager.GetSystemStructure() as DataStorage).GetAllChildrenByType<DataDevice>();
            var driver = drivers.GetManager((int)ProtocolTypeEnum.IEC103);
            foreach (var device in devices) {
                if (device.ProtocolType == (int)ProtocolTypeEnum.IEC103) {
                    foreach (DataFileFolder fileFolder in device.GetAllChildrenByType<DataFileFolder>()) {
                        // Every type 2 folder of an IEC103 device is updated, even when .sfd was
                        // already in its filter.
                        if (fileFolder.FolderTypeId == 2) {
                            if (!fileFolder.Filter.Contains("*.sfd")) {
                                fileFolder.Filter += ";*.sfd";
                            }
                            manager.UpdateElement(fileFolder, fileFolder);
                        }
                    }
                }
            }
        }

        private static void DoPostConvertTasksPx30CALVITEC(StorageManager manager, DriverCollection drivers) {
            DataDevice[] devices = (manager.GetSystemStructure() as DataStorage).GetAllChildrenByType<DataDevice>();
            IDriverManager driverManager = drivers.GetManager((int)ProtocolTypeEnum.IEC103);
            foreach (var device in devices) {
                // Only IEC103 devices that are not S30 are handled. Model must parse as an
                // integer; "610" gives 610, which together with edition mode 0 raises the mode to
                // 1, while "545" leaves the mode unchanged.
                if (device.ProtocolType == (int)ProtocolTypeEnum.IEC103 && !device.IsS30Device) {
                    var ports = device.GetAllChildrenByType<DataDevicePort>();
                    int DeviceType = 0;
                    DeviceType = Int32.Parse(device.Model);
                    if (device.IEC61850EditionMode == 0 && DeviceType >= 610) {
                        device.IEC61850EditionMode = 1;
                        manager.UpdateElement(device, device);
                    }

                    // Becomes true when the first port already holds a type 14 folder. The folder
                    // is prepared and inserted only while this is still false, so a port that
                    // already has one gets no second one.
                    bool shouldAdd = false;
                    foreach (DataFileFolder folder in ports[0].GetAllChildrenByType<DataFileFolder>()) {
                        if (folder.FolderTypeId == 14) {
                            shouldAdd = true;
                        }
                    }
                    if (!shouldAdd) {
                        foreach (DataFileFolder iec61850Folder in driverManager.PrepareDevicePortFolders(ports[0])) {
                            if (iec61850Folder.FolderTypeId == 14) {
                                device.IEC61850EditionMode = 1;
                                manager.UpdateElement(device, device);
                                ports[0].Elements.Add(iec61850Folder);
                                manager.InsertElement(iec61850Folder.Clone() as IElement, ports[0]);
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// All existing Px30 devices needs to remove the SFD menu text resource manager
        /// </summary>
        /// <param name="manager"></param>
        /// <param name="drivers"></param>
        private static void DoPostConvertTasksRemoveMenuTextsForPG89(StorageManager manager, DriverCollection drivers) {
            DataDevice[] devices = (manager.GetSystemStructure() as DataStorage).GetAllChildrenByType<DataDevice>().ToArray();
            var driver = drivers.GetManager((int)ProtocolTypeEnum.IEC103);
            foreach (var device in devices) {
                // IEC103 devices flagged as Pg89 lose every type 5 folder. Each file inside is
                // deleted from database and disk first, and then the folder itself.
                if (device.ProtocolType == (int)ProtocolTypeEnum.IEC103 && device.IsPg89Device) {
                    foreach (DataFileFolder fileFolder in device.GetAllChildrenByType<DataFileFolder>()) {
                        if (fileFolder.FolderTypeId == 5) {
                            foreach (DataFile file in fileFolder.GetAllChildrenByType<DataFile>()) {
                                manager.DeleteElement(file);
                            }
                            manager.DeleteElement(fileFolder);
                        }
                    }
                }
            }
        }

        /// <summary>
        /// All existing Px30 devices needs to remove the SFD filter 
        /// </summary>
        /// <param name="manager"></param>
        /// <param name="drivers"></param>
        private static void DoPostConvertTasksRemoveSFDForPx30(StorageManager manager, DriverCollection drivers) {
            DataDevice[] devices = (manager.GetSystemStructure() as DataStorage).GetAllChildrenByType<DataDevice>().ToArray();
            var driver = drivers.GetManager((int)ProtocolTypeEnum.IEC103);
            foreach (var device in devices) {
                if (device.ProtocolType == (int)ProtocolTypeEnum.IEC103 && !device.IsS30Device) {
                    foreach (DataFileFolder fileFolder in device.GetAllChildrenByType<DataFileFolder>()) {
                        if (fileFolder.FolderTypeId == 2) {
                            // Only the ";*.sfd" form that the support step appends is removed; for
                            // example, *.set;*.sfd becomes *.set. A filter that starts with *.sfd
                            // is left unchanged.
                            if (fileFolder.Filter.Contains(";*.sfd")) {
                                fileFolder.Filter = fileFolder.Filter.Replace(";*.sfd", "");
                            }
                            manager.UpdateElement(fileFolder, fileFolder);
                            foreach (DataFile file in fileFolder.GetAllChildrenByType<DataFile>()) {
                                if (file.Name.EndsWith(".sfd", StringComparison.InvariantCultureIgnoreCase)) {
                                    // removeFromDisk is false, so .sfd files leave the database
                                    // and the tree but stay on disk.
                                    manager.DeleteElement(file, false);
                                }
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Any existing folder that is related to course files will be upgraded so they can show .csv files
        /// from the Px and S40 devices
        /// </summary>
        /// <param name="manager"></param>
        /// <param name="drivers"></param>
        private static void DoPostConvertTasksMeasurementsFolderFilterExtendWithCSV(StorageManager manager, DriverCollection drivers) {
            DataDevice[] devices = (manager.GetSystemStructure() as DataStorage).GetAllChildrenByType<DataDevice>();
            // Unlike the other steps, every device is handled, whatever its protocol type.
            foreach (var device in devices) {                
                foreach (DataFileFolder fileFolder in device.GetAllChildrenByType<DataFileFolder>()) {
                    if (fileFolder.FolderTypeId == 10) {  //Course file
                        if (!fileFolder.Filter.Contains("*.csv")) {
                            fileFolder.Filter += ";*.csv";
                        }
                        manager.UpdateElement(fileFolder, fileFolder);
                    }
                }                
            }
        }

        /// <summary>
        /// Any Px30 with the Settings Folder will be upgraded so they can show .txt files
        /// from the Px and S40 devices
        /// </summary>
        /// <param name="manager"></param>
        /// <param name="drivers"></param>
        private static void DoPostConvertTasksSettingsFolderFilterExtendWithTXTForPx30(StorageManager manager, DriverCollection drivers) {
            DataDevice[] devices = (manager.GetSystemStructure() as DataStorage).GetAllChildrenByType<DataDevice>();
            foreach (var device in devices) {
                // Only IEC103 devices that are not S30 have .txt added, and only to their folders
                // of type 1.
                if (device.ProtocolType == (int)ProtocolTypeEnum.IEC103 && !device.IsS30Device) {
                    foreach (DataFileFolder fileFolder in device.GetAllChildrenByType<DataFileFolder>()) {
                        if (fileFolder.FolderTypeId == 1) { // Setting folder
                            if (!fileFolder.Filter.Contains("*.txt")) {
                                fileFolder.Filter += ";*.txt";
                            }
                            manager.UpdateElement(fileFolder, fileFolder);
                        }
                    }
                }
            }
        }
    }
}
