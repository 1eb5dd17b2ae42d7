/*
 * Loads, edits and saves an IEC103 menu text file for its document view, doing the file work in
 * the background-worker hooks of the base presenter. ProcessLoadData reads the file and flattens
 * its six text groups into one indexed item list, which CompleteLoadData hands to the view with
 * the file's language code and text version. Edits arrive through SetLabel, SetRegionalLanguage
 * and SetTextVersion and go straight into the file object, which ProcessSaveData and
 * ProcessSaveDataAs write out. The file's progress events are forwarded only around each read or
 * write, by registering the handler just before and removing it just after.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using System.Windows.Forms;
using Melrovex.Globalization;
using IEC103DotNetDriver.File.Iec103;
using Studio.Data.Driver.File;
using Studio.Data.Library;
using Studio.Data.Model.Configuration;
using Studio.View.Module.Document.MenuTextDocument;
using Studio.View.Module.Document.MenuTextDocument.Model;
using Studio.View.Module.IEC103.Documents.MenuText.Model;

namespace Studio.View.Module.IEC103.Documents.MenuText
{
    public class IEC103MenuTextDocumentPresenter : MenuTextDocumentPresenter
    {
        /// <summary>
        /// Outcome codes that the load and save-as work store in e.Result; CompleteLoadData turns
        /// them into the final status message, and any value other than None means failure.
        /// </summary>
        private enum WorkError
        {
            None = 0,
            NullReferenceMenuFile,
            MenuFileNotExist,
            ReadMenuFileFailed
        }

        /// <summary>
        /// Flattened items of all groups, cleared and refilled on every load and passed to the view
        /// only when loading succeeds.
        /// </summary>
        private readonly List<MenuTextDocumentItem> menuFileItems; 
        
        private Iec103MTELanguageCode menuFileLanguageCode;
        /// <summary>
        /// Reset to these initial values at the start of each load, so they carry file values only
        /// after a read that succeeded and was not cancelled.
        /// </summary>
        private int menuFileTextVersion;
                
        /// <summary>
        /// Set by ProcessSaveDataAs and read later by ChangeOpenedFile, so a save-as must run
        /// before the opened file is switched.
        /// </summary>
        private string newFileName;
        /// <summary>
        /// Running index across all groups during a load; it becomes each item's Index and is also
        /// the progress numerator.
        /// </summary>
        private int currentItemIndex;
        /// <summary>
        /// Makes the unregistration in Dispose happen only on the first call.
        /// </summary>
        private bool isDisposed;

        /// <summary>
        /// IEC103 Menu Text document presenter constructor.
        /// </summary>
        /// <param name="view">The document view.</param>
        [CLSCompliant(false)]
        public IEC103MenuTextDocumentPresenter(IIEC103MenuTextDocumentView view) : base(view)
        {
            currentItemIndex = 0;

            menuFileItems = new List<MenuTextDocumentItem>();
            menuFileLanguageCode = Iec103MTELanguageCode.None;
            menuFileTextVersion = 255;
        }

        /// <summary>
        /// Loads Menu Text data from the file.
        /// </summary>
        /// <param name="e">Event arguments of the load work.</param>
        protected override void ProcessLoadData(DoWorkEventArgs e)
        {
            // Result starts as None so every early return below overrides it with its specific
            // failure.
            e.Result = WorkError.None;
            menuFileLanguageCode = Iec103MTELanguageCode.None;
            menuFileTextVersion = 255;

            Iec103MTEFile menuTextFile = MenuTextFile as Iec103MTEFile;
            if (menuTextFile == null)
            {
                e.Result = WorkError.NullReferenceMenuFile;
                return;
            }

            // Existence is checked on the joined folder and name before reading, so a missing file
            // gets its own message instead of a read failure.
            if (!File.Exists(Path.Combine(menuTextFile.FilePath, menuTextFile.FileName)))
            {
                e.Result = WorkError.MenuFileNotExist;
                return;
            }

            // The handler is attached only for the duration of Read, so the file's own progress
            // drives the progress bar while reading.
            RegisterMenuFileHandlers(menuTextFile);

            int result = menuTextFile.Read();

            UnregisterMenuFileHandlers(menuTextFile);

            if (result != 0)
            {
                e.Result = WorkError.ReadMenuFileFailed;
                return;
            }

            // Cancellation is checked once after reading, and again for each item while
            // extracting.
            if (CancellationPending)
            {
                e.Cancel = true;
                return;
            }

            // Progress restarts at zero for the second phase, where it counts extracted items
            // instead of file reading.
            ReportProgress(0);
            SetProgressMessage(string.Format("{0}...", LanguageResources.GetString("ProcessingData")));

            // if the text version is not set in file, default version 1 is used
            if (menuTextFile.TextVersion == 0)
            {
                // The default is stored in the file object itself, not only in the value passed on
                // to the view.
                menuTextFile.TextVersion = 1;
            }

            menuFileTextVersion = menuTextFile.TextVersion;
            menuFileLanguageCode = menuTextFile.LanguageCode;

            bool success = FillMenuItemList(menuTextFile);
            // Extraction returns false only when it stopped for cancellation, so the work is then
            // marked cancelled rather than failed.
            e.Cancel = !success;
        }

        /// <summary>
        /// Fills the Menu Text items into the list.
        /// </summary>
        /// <param name="menuFile">The IEC103 Menu Text file.</param>
        /// <returns>True, if the document is not canceled.</returns>
        private bool FillMenuItemList(Iec103MTEFile menuFile)
        {
            // Starting from an empty list and index zero keeps indexes contiguous from 0 in group
            // order: addresses, units, function groups, menu tree, abbreviations, selection
            // tables.
            menuFileItems.Clear();
            currentItemIndex = 0;

            // The total over all six groups is passed to every extractor so the percentage is
            // global: with 10 addresses and 30 other texts, the 10th address reports 10 * 100 / 40
            // = 25.
            int maxItemsCount = menuFile.GetAddressesTextList().Count + menuFile.GetUnitsTextList().Count +
                menuFile.GetFunctionGroupsTextList().Count + menuFile.GetMenuTreeTextList().Count +
                menuFile.GetMenuTreeAbbrevTextList().Count + menuFile.GetSelectionTablesTextList().Count;

            // The && chain stops at the first group that sees cancellation and skips the remaining
            // groups.
            return ExtractAddressesItems(menuFile, maxItemsCount) && 
                ExtractUnitsItems(menuFile, maxItemsCount) &&
                ExtractFunctionGroupsItems(menuFile, maxItemsCount) &&
                ExtractMenuTreeItems(menuFile, maxItemsCount) &&
                ExtractMenuTreeAbbrevsItems(menuFile, maxItemsCount) &&
                ExtractSelectionTableItems(menuFile, maxItemsCount);         
        }

        private bool ExtractAddressesItems(Iec103MTEFile menuFile, int maxItemsCount)
        {
            int maxLength = menuFile.MaxAddressItemLength;
            var group = IEC103MenuTextDocumentItemGroup.Addresses;

            foreach (var address in menuFile.GetAddressesTextList())
            {
                if (CancellationPending)
                {
                    return false;
                }

                // Only address items get a non-empty Address; address.Key fills it and the inner
                // pair supplies the name and the text.
                var item = new IEC103MenuTextDocumentItem(currentItemIndex++, address.Key, address.Value.Key, address.Value.Value, group, maxLength);
                menuFileItems.Add(item);

                ReportProgress(CountProgressPercentage(currentItemIndex, maxItemsCount));
            }

            return true;
        }

        private bool ExtractUnitsItems(Iec103MTEFile menuFile, int maxItemsCount)
        {
            int maxLength = menuFile.MaxUnitItemLength;
            List<KeyValuePair<string, string>> itemList = menuFile.GetUnitsTextList();

            return ExtractKeyValuePairItems(itemList, IEC103MenuTextDocumentItemGroup.Units, maxLength, maxItemsCount);
        }

        private bool ExtractFunctionGroupsItems(Iec103MTEFile menuFile, int maxItemsCount)
        {
            int maxLength = menuFile.MaxFunctionGroupTextLength;
            List<KeyValuePair<string, string>> itemList = menuFile.GetFunctionGroupsTextList();

            return ExtractKeyValuePairItems(itemList, IEC103MenuTextDocumentItemGroup.FunctionGroups, maxLength, maxItemsCount);
        }

        private bool ExtractMenuTreeItems(Iec103MTEFile menuFile, int maxItemsCount)
        {
            int maxLength = menuFile.MaxMenuTreeTextLength;
            List<KeyValuePair<string, string>> itemList = menuFile.GetMenuTreeTextList();

            return ExtractKeyValuePairItems(itemList, IEC103MenuTextDocumentItemGroup.MenuTree, maxLength, maxItemsCount);
        }

        private bool ExtractMenuTreeAbbrevsItems(Iec103MTEFile menuFile, int maxItemsCount)
        {
            var group = IEC103MenuTextDocumentItemGroup.MenuTreeAbbreviations;

            foreach (var textItem in menuFile.GetMenuTreeAbbrevTextList())
            {
                if (CancellationPending)
                {
                    return false;
                }
                
                // Abbreviations use a per-key length limit, forbid the group separator character
                // and disallow empty values, so they are built with the short constructor and
                // configured afterwards.
                var item = new IEC103MenuTextDocumentItem(currentItemIndex++, string.Empty, textItem.Key, textItem.Value, group);
                item.MaxLength = menuFile.GetMaxMenuTreeAbbrevTextLength(textItem.Key);
                item.ForbiddenCharacter = menuFile.MenuTreeAbbrevGroupSeparator;
                item.AllowEmptyValue = false;
                menuFileItems.Add(item);

                ReportProgress(CountProgressPercentage(currentItemIndex, maxItemsCount));
            }

            return true;
        }

        private bool ExtractSelectionTableItems(Iec103MTEFile menuFile, int maxItemsCount)
        {
            int maxLength = menuFile.MaxSelectionTableTextLength;
            List<KeyValuePair<string, string>> itemList = menuFile.GetSelectionTablesTextList();

            return ExtractKeyValuePairItems(itemList, IEC103MenuTextDocumentItemGroup.SelectionTables, maxLength, maxItemsCount);
        }

        /// <summary>
        /// Shared loop for the four groups whose texts are plain name-text pairs; their Address
        /// stays empty.
        /// </summary>
        private bool ExtractKeyValuePairItems(List<KeyValuePair<string, string>> itemList, IEC103MenuTextDocumentItemGroup itemGroup, int maxItemLength, int maxItemsCount)
        {
            foreach (var item in itemList)
            {
                if (CancellationPending)
                {
                    return false;
                }

                // currentItemIndex is incremented after use, so the first item gets 0 and the
                // progress count includes the item just added.
                menuFileItems.Add(new IEC103MenuTextDocumentItem(currentItemIndex++, string.Empty, item.Key, item.Value, itemGroup, maxItemLength));
                ReportProgress(CountProgressPercentage(currentItemIndex, maxItemsCount));
            }

            return true;
        }

        private int CountProgressPercentage(int currentValue, int maximumValue)
        {
            // Multiplying before dividing keeps integer precision: 1 of 3 gives 100 / 3 = 33, not
            // 0.
            return currentValue * 100 / maximumValue;
        }

        /// <summary>
        /// Determines whether the reading process of the Text file is succesful.
        /// </summary>
        /// <param name="e">Event arguments of the load work.</param>
        protected override void CompleteLoadData(RunWorkerCompletedEventArgs e)
        {
            // Any result that is not a WorkError, including null, is reported as an unreadable
            // file.
            if (!(e.Result is WorkError))
            {
                EndProgress(LanguageResources.GetString("CannotReadFile"), false);
                return;
            }

            string endMessage = string.Empty;
            bool success = false;

            switch ((WorkError)e.Result)
            {
                case WorkError.None:
                    endMessage = LanguageResources.GetString("OperationSuccess");
                    success = true;
                    // The view receives the whole list built during ProcessLoadData; an
                    // IEC103-specific view then also gets the language code and text version.
                    ViewInstance.UpdateData(menuFileItems);

                    IIEC103MenuTextDocumentView iec103View = ViewInstance as IIEC103MenuTextDocumentView;
                    if (iec103View != null)
                    {
                        iec103View.SetLanguageCode(menuFileLanguageCode);
                        iec103View.SetTextVersion(menuFileTextVersion);
                    }
                    break;

                case WorkError.MenuFileNotExist:
                    endMessage = LanguageResources.GetString("FileDoesNotExist");
                    break;

                case WorkError.ReadMenuFileFailed:
                    endMessage = LanguageResources.GetString("ReadingFileFailed");
                	break;

                // NullReferenceMenuFile has no case of its own and ends here with the generic read
                // message.
                default:
                    endMessage = LanguageResources.GetString("CannotReadFile");
                	break;
            }

            EndProgress(endMessage, success);
        }

        /// <summary>
        /// Saves the Menu Text data in the document to the current file.
        /// </summary>
        /// <param name="e">Event arguments of the save to current file work.</param>
        protected override void ProcessSaveData(DoWorkEventArgs e)
        {
            if (CancellationPending)
            {
                e.Cancel = true;
                return;
            }

            // The write goes through the base-typed MenuTextFile, but progress is forwarded only
            // when it is an Iec103MTEFile.
            RegisterMenuFileHandlers(MenuTextFile as Iec103MTEFile);

            int error = MenuTextFile.Write();

            UnregisterMenuFileHandlers(MenuTextFile as Iec103MTEFile);

            // A bool goes into Result here, unlike the WorkError used by loading; CompleteSaveData
            // expects that bool.
            e.Result = (error == 0);
        }

        /// <summary>
        /// Determines whether the process of saving the Text file is successful.
        /// </summary>
        /// <param name="e">Event arguments of the save to current file work.</param>
        protected override void CompleteSaveData(RunWorkerCompletedEventArgs e)
        {
            // Only a true bool counts as success; a missing or non-bool result is reported as a
            // write failure.
            if (e.Result is bool && (bool)e.Result)
            {
                EndProgress(LanguageResources.GetString("OperationSuccess"), true);
                // The modified flag is cleared only after a successful write, so a failed write
                // leaves the edits marked as unsaved.
                ViewInstance.MarkAsModified(false);
            }
            else
            {
                EndProgress(LanguageResources.GetString("CannotWriteFile"), false);
            }
        }

        /// <summary>
        /// Saves the Menu Text data in the document to the new file.
        /// </summary>
        /// <param name="e">Event arguments of the save to new file work.</param>
        protected override void ProcessSaveDataAs(DoWorkEventArgs e)
        {
            // The new file name arrives as the worker argument and is kept in a field for
            // ChangeOpenedFile after the work completes.
            newFileName = e.Argument as string;

            if (string.IsNullOrEmpty(newFileName))
            {
                throw new ArgumentException("File name cannot be null nor empty.");
            }

            if (CancellationPending)
            {
                e.Cancel = true;
                return;
            }

            // The new file goes into the same folder as the current one: a current path folder/old
            // with the name new gives folder/new.
            string filePath = Path.Combine(Path.GetDirectoryName(FileProxy.Path), newFileName);
            var menuFile = MenuTextFile as Iec103MTEFile;

            if (menuFile == null)
            {
                // A WorkError here is not a bool, so CompleteSaveDataAs reports it as a write
                // failure.
                e.Result = WorkError.NullReferenceMenuFile;
                return;
            }

            RegisterMenuFileHandlers(menuFile);

            var error = menuFile.WriteAs(filePath);

            UnregisterMenuFileHandlers(menuFile);

            e.Result = error == 0;
        }

        /// <summary>
        /// Determines whether the process of saving the Text file is successful.
        /// </summary>
        /// <param name="e">Event arguments of the save to new file work.</param>
        protected override void CompleteSaveDataAs(RunWorkerCompletedEventArgs e)
        {
            if (e.Result is bool && (bool)e.Result)
            {
                EndProgress(LanguageResources.GetString("OperationSuccess"), true);
                // ChangeOpenedFile runs before the title refresh so the title shows the newly
                // written file.
                ChangeOpenedFile();
                ViewInstance.MarkAsModified(false);
                ViewInstance.RefreshTitle();
            }
            else
            {
                EndProgress(LanguageResources.GetString("CannotWriteFile"), false);
            }
        }

        /// <summary>
        /// Changes the name of the current opened menu text document by a new one if saving the IEC-103 Menu Text Document in a different file.
        /// </summary>
        /// <returns>True, if the Menu Text document file is changed.</returns>
        private bool ChangeOpenedFile()
        {
            // The cloned data file stands for the newly written file; if the clone is not a
            // DataFile nothing is changed.
            var clonedFile = FileProxy.Data.Clone() as DataFile;

            if (clonedFile == null)
            {
                return false;
            }

            clonedFile.Name = newFileName;
            clonedFile.Description = UserFileDescription;
            // The clone is inserted under the same parent as the current file.
            DataFacade.MainContainer.Insert(clonedFile, FileProxy.Data.Parent);

            // When the current proxy is registered, the open-files entry moves from the old proxy
            // to the clone's proxy, still tied to this view's form, and that proxy becomes the
            // selected element.
            if (DataFacade.Proxies.Contains(FileProxy))
            {
                FilesManager.OpenFiles.Remove(FileProxy);
                FileProxy = DataFacade.Proxies[clonedFile] as IFileProxy;
                FilesManager.OpenFiles.Add(FileProxy, ViewInstance as Form);

                if (FileProxy != null)
                {
                    DataFacade.SelectedElement = FileProxy;
                }
            }

            return true;
        }

        private void RegisterMenuFileHandlers(Iec103MTEFile file)
        {
            // Accepts null so callers can pass the result of an 'as' cast directly.
            if (file != null)
            {
                file.ProgressChanged += OnMenuTextFileProgressChanged;
            }
        }

        private void UnregisterMenuFileHandlers(Iec103MTEFile file)
        {
            if (file != null)
            {
                file.ProgressChanged -= OnMenuTextFileProgressChanged;
            }
        }

        private void OnMenuTextFileProgressChanged(object sender, AProgressMonitorEventArgs e)
        {
            // Events arriving while no work is running are ignored; otherwise current over max is
            // scaled to a percentage, e.g. 50 of 200 gives 25.
            if (IsWorking)
            {
                ReportProgress(e.ProgressCurrent * 100 / e.ProgressMax);
            }
        }

        /// <summary>
        /// Changes the text of a Menu Text item in the file model.
        /// </summary>
        /// <param name="item">The Menu Text document item containing the new text.</param>
        public override void SetLabel(MenuTextDocumentItem item)
        {
            var menuItem = item as IEC103MenuTextDocumentItem;

            if (menuItem == null)
            {
                return;
            }

            var menuFile = MenuTextFile as Iec103MTEFile;

            if (menuFile == null)
            {
                return;
            }

            // Address items are written by their Address key, items of all other groups by Name.
            switch (menuItem.Group)
            {
                case IEC103MenuTextDocumentItemGroup.None:
                    // None and unknown groups return before base.SetLabel, so the base class is
                    // not told about the change.
                    return;

                case IEC103MenuTextDocumentItemGroup.Addresses:
                    menuFile.SetAddressText(menuItem.Address, menuItem.Value);
                    break;

                case IEC103MenuTextDocumentItemGroup.Units:
                    menuFile.SetUnitText(menuItem.Name, menuItem.Value);
                    break;

                case IEC103MenuTextDocumentItemGroup.FunctionGroups:
                    menuFile.SetFunctionGroupText(menuItem.Name, menuItem.Value);
                    break;

                case IEC103MenuTextDocumentItemGroup.MenuTree:
                    menuFile.SetMenuTreeTextData(menuItem.Name, menuItem.Value);
                    break;

                case IEC103MenuTextDocumentItemGroup.MenuTreeAbbreviations:
                    menuFile.SetMenuTreeAbbrevText(menuItem.Name, menuItem.Value);
                    break;

                case IEC103MenuTextDocumentItemGroup.SelectionTables:
                    menuFile.SetSelectionTableText(menuItem.Name, menuItem.Value);
                    break;

                default:
                	return;
            }

            base.SetLabel(item);
        }

        /// <summary>
        /// Changes <paramref name="language"/> of the IEC103 Menu text document.
        /// </summary>
        /// <param name="language">The new language code.</param>
        [CLSCompliant(false)]
        public void SetRegionalLanguage(Iec103MTELanguageCode language)
        {
            var menuFile = MenuTextFile as Iec103MTEFile;

            // The document is marked modified only when the value actually changes, so setting the
            // same language again leaves it unmarked.
            if (menuFile != null && menuFile.LanguageCode != language)
            {
                menuFile.LanguageCode = language;
                ViewInstance.MarkAsModified(true);
            }
        }

        /// <summary>
        /// Changes <paramref name="version"/> of the IEC103 Menu text document.
        /// </summary>
        /// <param name="version">The new text version (1-255).</param>
        public void SetTextVersion(int version)
        {
            var menuFile = MenuTextFile as Iec103MTEFile;

            // As with the language, an unchanged version does not mark the document modified.
            if (menuFile != null && menuFile.TextVersion != version)
            {
                menuFile.TextVersion = version;
                ViewInstance.MarkAsModified(true);
            }
        }

        protected override void Dispose(bool dispose)
        {
            if (!isDisposed)
            {
                if (dispose)
                {
                    // Removes the progress handler from the current file object, which is
                    // otherwise detached only after a read or write finishes.
                    UnregisterMenuFileHandlers(MenuTextFile as Iec103MTEFile);
                }

                isDisposed = true;
            }

            base.Dispose(dispose);
        }
    }
}
