/*
 * Copies selected elements from a loaded source system model into another system's storage on a
 * background thread, reporting each step through ChangeMessage. OnDoWork opens a StorageManager on
 * the destination path and finds the target element. For each selected element it runs the
 * location and device conflict checks, then either copies the element directly or, on a name
 * clash, asks the user to rename or skip it. After the loop, when importing to the root, the
 * source user data folder is merged into the destination one. The warningPresents flag gathered
 * during the run decides in OnRunWorkerCompleted whether success is reported with warnings.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using Melrovex.Globalization;
using Studio.Data.Facade;
using Studio.Data.Facade.StorageManager;
using Studio.Data.Library;
using Studio.Data.Model;
using Studio.Data.Model.Configuration;
using Studio.Data.Model.Exceptions.DatabaseAdapter;
using Studio.Infrastructure;
using Studio.Logger;
using Studio.View.Controls.Dialog;
using Studio.View.Module.Systems.TLV;

namespace Studio.View.Module.Systems.Workers
{
    internal class ImportSystemElementsWorker : BackgroundOperation
    {
        #region Members

        /// <summary>
        /// Source tree; supplies the selected elements and, through its root, the user data folder
        /// that may be merged.
        /// </summary>
        private SelectableTLVModel modelWithSelectedElements;
        /// <summary>
        /// Full name of the target element inside the destination storage; null or empty means the
        /// storage root itself.
        /// </summary>
        private string destElementFullName = null;
        private string pathToDestinationSystem = null;
        /// <summary>
        /// Set whenever an element was skipped or renamed, or had a device removed;
        /// OnRunWorkerCompleted turns a successful run with this flag set into SuccessWithWarning.
        /// </summary>
        private bool warningPresents = false;
        /// <summary>
        /// Answer to the last rename-or-skip question; it is kept across elements so it can be
        /// reused when SkipChoice is set.
        /// </summary>
        private DialogResult lastRenameQuestionResult = DialogResult.None;
        /// <summary>
        /// When true, the selection is flattened to its devices, which are all copied straight
        /// under the destination, and the user data folder merge is not done.
        /// </summary>
        private bool ignoreHierarchy;

        #endregion Members

        #region Constructor

        public ImportSystemElementsWorker(SelectableTLVModel modelWithSelectedElements, string destElementFullName, string pathToDestinationSystem, bool ignoreHierarchy)
        {
            this.modelWithSelectedElements = modelWithSelectedElements;
            this.pathToDestinationSystem = pathToDestinationSystem;
            this.destElementFullName = destElementFullName;
            this.ignoreHierarchy = ignoreHierarchy;
            lastRenameQuestionResult = DialogResult.None;
        }
        #endregion Constructor

        #region Methods

        /// <summary>
        /// Runs the import. Canceled is checked between the main steps, so a cancel stops the run
        /// before the next element, and elements already copied stay in the destination. Both catch
        /// levels log, report and clear Succeeded, and the finally block closes the connection only
        /// when it was opened.
        /// </summary>
        protected override void OnDoWork(DoWorkEventArgs e)
        {
            base.OnDoWork(e);
            StorageManager storageManager = null;
            bool connected = false;

            try
            {
                if (Canceled) return;
                List<IElement> selectedElements = modelWithSelectedElements.GetSelectedElements();

                // Looks up the user data folder among the root's direct children before
                // flattening, since flattening would drop it; the result is null when the source
                // has none.
                IElement usaDataFolder = modelWithSelectedElements?.Root?.Data?.Data?.Elements.FirstOrDefault(x => x is DataFileFolder && ((DataFileFolder)x).IsUserDataFolder);
                if (Canceled) return;

                if (ignoreHierarchy)
                {
                    // Example: selecting folder A, which holds device D1 and subfolder B with
                    // device D2, yields [D1, D2].
                    selectedElements = GetDevicesFlatList(selectedElements);
                }

                storageManager = new StorageManager(pathToDestinationSystem);
                try
                {
                    // A DatabaseErrorException here is only reported; connected stays false, so
                    // the check below ends the run with the could-not-open message.
                    connected = storageManager.InitializeConnection();
                }
                catch (DatabaseErrorException dbEx)
                {
                    Trace.WriteLine(dbEx.ToString(), "SystemSynchronizationDialog OnSystemSynchronizationDialogLoad DatabaseErrorException");
                    EventLogger.Instance.WriteException(dbEx);
                    ChangeMessage(dbEx.Message);
                }

                if (!connected)
                {
                    ChangeMessage($"{LanguageResources.GetString("CouldNotOpenSystem")}: {storageManager.StoragePath}");
                    return;
                }

                if (Canceled) return;

                IElement destElement = null;
                IElement storageElement = storageManager.GetSystemStructure();
                // An empty destination name targets the storage root; otherwise the tree is
                // searched depth-first for an exact full-name match.
                if (string.IsNullOrEmpty(destElementFullName))
                {
                    destElement = storageElement;
                }
                else
                {
                    destElement = FindElementByFullName(storageElement, destElementFullName);
                }

                if (Canceled) return;

                try
                {
                    foreach (IElement selectedElement in selectedElements)
                    {
                        if (Canceled) return;

                        ChangeMessage(string.Format(LanguageResources.GetString("ImportingElementTo"), selectedElement.FullName, destElement.FullName));

                        // Both conflict checks must pass; because of the && operator, the device
                        // check is not run when the location check has already rejected the
                        // element.
                        if (HandleUniqueLocationElements(destElement, selectedElement) && HandleUniqueDevices(destElement, selectedElement))
                        {
                            // A name clash among the destination's direct children needs a rename
                            // or a skip; the clash alone counts as a warning, even when a rename
                            // follows.
                            if (StorageUtils.ContainsName(selectedElement.Name, destElement.Elements))
                            {
                                string newName = HandleRenaming(selectedElement, destElement);
                                warningPresents = true;

                                if (string.IsNullOrEmpty(newName) == false)
                                {
                                    ChangeMessage(string.Format(LanguageResources.GetString("RenamingElementTo"), selectedElement.Name, newName));
                                    // The clone gets the new name and is inserted, then the
                                    // original's children are copied under it one by one, so the
                                    // source element keeps its own name.
                                    IElement newElement = selectedElement.Clone() as IElement;

                                    newElement.Name = newName;

                                    storageManager.InsertElement(newElement, destElement);

                                    foreach (IElement element in selectedElement.Elements)
                                    {
                                        storageManager.CopyElement(element, newElement, true);
                                    }
                                }
                                else
                                {
                                    string message = $"{LanguageResources.GetString("AnotherElementExistsAtDestination")}: {destElement.FullName}\\{selectedElement.Name}.{Environment.NewLine}{LanguageResources.GetString("DuplicateNamesNotSupported")}. {LanguageResources.GetString("ElementHasBeenSkippedDuringImport")}.";
                                    ChangeMessage(message);
                                }

                                if (Canceled) return;
                            }
                            else
                            {
                              // No clash, so the element is copied as it is under the destination.
                              storageManager.CopyElement(selectedElement, destElement, true);
                            }
                        }
                    }

                    // The user data folder is merged only when importing to the root of a
                    // hierarchical copy, so its files land in the destination system's own user
                    // data folder.
                    if (usaDataFolder != null && destElement == storageElement && !ignoreHierarchy)
                    {
                        HandleSystemUDFImport(usaDataFolder, destElement, storageManager);
                    }

                    Succeeded = true;
                }
                catch (Exception ex)
                {
                    EventLogger.Instance.WriteException(ex);
                    ChangeMessage($"{LanguageResources.GetString("Exception")}: {ex.Message}");
                    ChangeMessage($"{LanguageResources.GetString("OperationFail")}.");
                    Succeeded = false;
                }
            }
            catch (Exception ex)
            {
                EventLogger.Instance.WriteException(ex);
                ChangeMessage($"{LanguageResources.GetString("Exception")}: {ex.Message}");
                ChangeMessage($"{LanguageResources.GetString("OperationFail")}.");
                Succeeded = false;
            }
            finally
            {
                try
                {
                    if (storageManager != null && connected)
                    {
                        storageManager.CloseConnection();
                    }

                    // A cancel overrides any success, so no success message is shown for a partial
                    // import.
                    if (Canceled)
                    {
                        Succeeded = false;
                    }
                    else if (Succeeded)
                    {
                        ChangeMessage(LanguageResources.GetString("OperationSuccess"));
                    }
                }
                catch (Exception ex)
                {
                    EventLogger.Instance.WriteException(ex);
                }
            }
        }

        /// <summary>
        /// Merges the source user data folder into the destination system. When the destination has
        /// no such folder, the whole folder is copied; otherwise each child is added separately so
        /// that existing entries are kept.
        /// </summary>
        private void HandleSystemUDFImport(IElement srcUDF, IElement dstSystem, StorageManager storageManager)
        {
            if (srcUDF == null && dstSystem == null)
                return;
            ChangeMessage(string.Format(LanguageResources.GetString("ImportingElementTo"), srcUDF.FullName, dstSystem.FullName));
            IElement dstUDF = dstSystem?.Elements.FirstOrDefault(x => x is DataFileFolder && ((DataFileFolder)x).IsUserDataFolder);
            if (dstUDF == null)
            {
                storageManager.CopyElement(srcUDF, dstSystem, true);
            }
            else
            {
                foreach (IElement element in srcUDF.Elements)
                {
                    CopyElementToUDF(element, dstUDF, storageManager);
                }
            }
        }

        /// <summary>
        /// Adds one user data entry. On a name clash it copies the file on disk to a free name
        /// inside the destination folder (overwriting any file of that name there), renames the
        /// source element in memory to match, and inserts it.
        /// </summary>
        private void CopyElementToUDF(IElement element, IElement dstUDF, StorageManager storageManager)
        {
            //If element exists, we should not overwrite it
            //Find if the same name is taken
            if (dstUDF.Elements.Any(e => e.Name.Equals(element.Name)))
            {
                // Example: if notes.txt is taken, MakeUnique may return notes_001.txt; an empty
                // result means no free name was found, and the entry is skipped.
                string newFileName = MakeUnique(element.Name, dstUDF.Elements);
                if (String.IsNullOrEmpty(newFileName))
                {
                    string message = $"{LanguageResources.GetString("AnotherElementExistsAtDestination")}: {dstUDF.FullName}\\{element.Name}.{Environment.NewLine}{LanguageResources.GetString("DuplicateNamesNotSupported")}. {LanguageResources.GetString("ElementHasBeenSkippedDuringImport")}.";
                    ChangeMessage(message);
                    return;
                }

                string outMessage = $"{LanguageResources.GetString("AnotherElementExistsAtDestination")}: {dstUDF.Name}.{Environment.NewLine}";
                outMessage += string.Format(LanguageResources.GetString("RenamingElementTo"), element.Name, newFileName);
                ChangeMessage(outMessage);

                // Copy File
                string filePathToCopy = FileUtilities.GetFullPath(element);
                string filePathCopyTo = Path.Combine(FileUtilities.GetFullPath(dstUDF), newFileName);
                File.Copy(filePathToCopy, filePathCopyTo, true);
                // The source element's own Name is changed here, so the source model shows the new
                // name afterwards.
                element.Name = newFileName;
                storageManager.InsertElement(element, dstUDF);
            }
            else
            {
                storageManager.CopyElement(element, dstUDF, true);
            }
        }

        /// <summary>
        /// returns the name itself when it is free, otherwise a numbered free name, or an empty string when none is found
        /// </summary>
        public string MakeUnique(string elementName, IElementCollection elements)
        {

            // Each pass checks the current candidate against all names, case-sensitively, and
            // returns it when it is free; otherwise the next candidate is built from the original
            // stem and extension, so numbers never stack. Example: with report.txt and
            // report_001.txt taken, pass 1 yields report_001.txt, pass 2 yields report_002.txt,
            // and pass 3 returns it. Once counter reaches 999, an empty string is returned.
            string fileNameWithoutExt = Path.GetFileNameWithoutExtension(elementName);
            string fileExt = Path.GetExtension(elementName);

            int counter = 1;
            for (; counter < 999; counter++)
            {
                if (elements.Any(e => e.Name.Equals(elementName)))
                {
                    elementName = String.Format("{0}_{1:D3}{2}", fileNameWithoutExt, counter, fileExt); ;
                }
                else
                {
                    return elementName;
                }
            }
            return string.Empty;
        }
        /// <summary>
        /// Called on cancel; marks the run as failed and tells the user that elements already
        /// imported are not rolled back.
        /// </summary>
        protected override void OnRunWorkerCanceled()
        {
            Succeeded = false;
            ChangeMessage($"{LanguageResources.GetString("ImportSystemElementsTerminated")}. " +
                $"{LanguageResources.GetString("ThoseImportedWillRemain")}.");
        }

        /// <summary>
        /// Maps the outcome to Status: failure gives Error, and success gives Success, or
        /// SuccessWithWarning when warningPresents was set during the run.
        /// </summary>
        protected override void OnRunWorkerCompleted(RunWorkerCompletedEventArgs e)
        {
            if (Succeeded == true)
            {
                if (warningPresents)
                {
                    Status = BackgroundOperationStatus.SuccessWithWarning;
                }
                else
                {
                    Status = BackgroundOperationStatus.Success;
                }
            }
            else
            {
                Status = BackgroundOperationStatus.Error;
            }
        }

        /// <summary>
        /// Rejects an element flagged unique per location when the destination already has a direct
        /// child with the same type id. It reports the first such child as the conflict and sets
        /// the warning flag.
        /// </summary>
        private bool HandleUniqueLocationElements(IElement destElement, IElement element)
        {
            bool elementCanBeInserted = true;
            if (element.IsUniquePerLocation)
            {
                List<IElement> elementsFromTheSameFolder = StorageUtils.GetElementsByType(element.TypeId, destElement.Elements).ToList();

                foreach (IElement el in elementsFromTheSameFolder)
                {
                    if (element.IsUniquePerLocation)
                    {
                        elementCanBeInserted = false;
                        warningPresents = true;

                        ChangeMessage($"{LanguageResources.GetString("ElementHasBeenSkippedDuringImport")}. {string.Format(LanguageResources.GetString("ImportedUserDataFolderHasMatchingElement"), element.FullName, el.FullName)}.\n" +
                            $"{LanguageResources.GetString("ToPreventDataOverwirteElementOmitted")}. {string.Format(LanguageResources.GetString("ToResolveImportConflitUse"), LanguageResources.GetString("SynchronizeSystem"))}.");
                        break;
                    }
                }
            }
            return elementCanBeInserted;
        }


        /// <summary>
        /// A device is rejected when StorageUtils finds a matching unique device anywhere in the
        /// destination storage. For any other element, its device descendants are searched, and the
        /// first one with a match is removed from its parent's collection in the source tree, so
        /// the element can still be copied without it.
        /// </summary>
        private bool HandleUniqueDevices(IElement destElement, IElement element)
        {
            bool elementCanBeInserted = true;
            if (element is DataDevice sourceDevice)
            {
                IElement matchingDevice = StorageUtils.FindMatchingUniqueDevice(sourceDevice, destElement.Storage);
                if (matchingDevice != null)
                {
                    elementCanBeInserted = false;
                    warningPresents = true;
                    ChangeMessage($"{LanguageResources.GetString("ElementHasBeenSkippedDuringImport")}. {string.Format(LanguageResources.GetString("ImportedRelayHasMatchingElement"), element.FullName, matchingDevice.FullName)}.\n" +
                            $"{LanguageResources.GetString("ToPreventDataOverwirteElementOmitted")}. {string.Format(LanguageResources.GetString("ToResolveImportConflitUse"), LanguageResources.GetString("SynchronizeSystem"))}.");
                }
            }
            else
            {
                List<DataDevice> devices = element.GetAllChildrenByType<DataDevice>().ToList();
                foreach (var dataDevice in devices)
                {
                    IElement matchingDevice = StorageUtils.FindMatchingUniqueDevice(dataDevice, destElement.Storage);
                    if (matchingDevice != null)
                    {
                        elementCanBeInserted = true;
                        warningPresents = true;
                        ChangeMessage($"{LanguageResources.GetString("ElementHasBeenSkippedDuringImport")}. {string.Format(LanguageResources.GetString("ImportedRelayHasMatchingElement"), dataDevice.FullName, matchingDevice.FullName)}.\n" +
                            $"{LanguageResources.GetString("ToPreventDataOverwirteElementOmitted")}. {string.Format(LanguageResources.GetString("ToResolveImportConflitUse"), LanguageResources.GetString("SynchronizeSystem"))}.");

                        // This changes the source model; because of the break, only the first
                        // matching device is removed.
                        dataDevice.Parent.Elements.Remove(dataDevice);
                        break;
                    }
                }
            }
            return elementCanBeInserted;
        }

        /// <summary>
        /// Returns the new name chosen by the user, or an empty string when the element should be
        /// skipped.
        /// </summary>
        private string HandleRenaming(IElement elementToInsert, IElement destination)
        {
            string newName = string.Empty;
            // Builds the path shown to the user: the storage name, then the destination path
            // joined by backslashes, then the element name.
            string fullElementName = destination.Storage.Name + StorageUtils.GetElementStoragePath(destination, "\\") + "\\" + elementToInsert.Name;

            // When SkipChoice is set, no question is asked and the stored answer from an earlier
            // element is reused; since that field starts as None, nothing is renamed until a
            // question has been answered with Yes.
            if (SkipChoice == false)
            {
                string message = $"{LanguageResources.GetString("AnotherElementExistsAtDestination")}: {fullElementName}.{Environment.NewLine}";
                message += $"{LanguageResources.GetString("DuplicateNamesNotSupported")}. {string.Format(LanguageResources.GetString("RenameOrSkip"), LanguageResources.GetString("Rename"), LanguageResources.GetString("Skip"))}.";
                lastRenameQuestionResult = WaitForUserChoice(message, BackgroundChoiceButtons.RenameSkipCancel, false);
            }

            if (lastRenameQuestionResult == DialogResult.Yes)
            {
                ChangeMessage($"{LanguageResources.GetString("Renaming")}: {elementToInsert.Name}");
                using (ElementRenameDialog renameDialog = new ElementRenameDialog(elementToInsert.Name, fullElementName))
                {
                    // The dialog gets a 50-character limit and the names of the destination's
                    // direct children, compared ignoring case, so the new name cannot clash there.
                    renameDialog.MaxNameLength = 50;
                    List<string> alreadyUsedNames = new List<string>();
                    foreach (IElement element in destination.Elements)
                    {
                        alreadyUsedNames.Add(element.Name);
                    }

                    renameDialog.AlreadyUsedNames = alreadyUsedNames;
                    renameDialog.IgnoreCase = true;
                    // A name is taken only if the dialog is confirmed with OK and the name differs
                    // from the old one; cancelling, or keeping the same name, leads to a skip.
                    if (renameDialog.ShowDialog(ServicesManager.Get<IApplicationController>().GetActiveForm()) == DialogResult.OK
                        && renameDialog.ElementName.Equals(elementToInsert.Name) == false)
                    {
                        newName = renameDialog.ElementName;
                    }
                }
            }

            return newName;
        }

        /// <summary>
        /// Depth-first, pre-order search that compares full names exactly and case-sensitively; the
        /// first match wins, and null is returned when nothing matches.
        /// </summary>
        private IElement FindElementByFullName(IElement element, string fullName)
        {
            if (element.FullName.Equals(fullName))
            {
                return element;
            }

            if (element.Elements == null)
            {
                return null;
            }

            foreach (var tmpElement in element.Elements)
            {
                IElement resultElement = FindElementByFullName(tmpElement, fullName);

                if (resultElement != null)
                {
                    return resultElement;
                }
            }

            return null;
        }


        /// <summary>
        /// Replaces each selected non-device element with the devices found beneath it,
        /// recursively. A device is kept as it is and its own children are not searched; elements
        /// that are neither devices nor have children are dropped.
        /// </summary>
        private List<IElement> GetDevicesFlatList(List<IElement> selectedElements)
        {
            List<IElement> flatingResult = new List<IElement>();

            foreach (var element in selectedElements)
            {
                if (element is DataDevice)
                {
                    flatingResult.Add(element);
                }
                else
                {
                    if (element.Elements != null && element.Elements.Count > 0)
                    {
                        flatingResult.AddRange(GetDevicesFlatList(element.Elements.ToList()));
                    }
                }
            }
            return flatingResult;
        }

        #endregion Methods
    }
}
