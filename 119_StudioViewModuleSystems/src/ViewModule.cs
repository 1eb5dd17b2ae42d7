/*
 * Manages the single open system storage and the File-menu entries that act on it. Two parallel
 * sets of menu items (main page and start page) are built, bound to named commands, relabelled on
 * language change, and enabled or disabled from the data facade's current container whenever the
 * selection changes. Opening, creating, removing, deleting, loading, compacting, importing,
 * exporting and synchronizing a system mostly run a worker under a ProgressDialog, after checks on
 * open documents and on the DeviceConnectionManager's logged-on device list. Only the first
 * element of the main container counts as the current system, and OnlyOneStorageCanBeOpen removes
 * it before another is attached. Handlers that touch controls test InvokeRequired and re-enter on
 * the UI thread, and long operations are bracketed by the LockStudioSimple and UnlockStudio
 * commands.
 */
#region Imports

using System;
using System.ComponentModel;
using System.IO;
using System.Collections.Generic;
using System.Windows.Forms;
using System.Drawing;
using Melrovex.Common;
using Melrovex.Globalization;
using Melrovex.Registry;
using Studio.MsgBox;
using Studio.Data.Library;
using Studio.Data.Library.Device;
using Studio.Data.Model;
using Studio.Data.Facade.Context.CommonContexts;
using Studio.Data.Facade.Workers;
using Studio.Data.Facade;
using Studio.Security;
using Studio.View.Library;
using Studio.View.Library.Module;
using Studio.Infrastructure;
using Studio.View.Module.General;
using Studio.View.Module.General.TLV;
using Studio.View.Module.Device;
using Studio.View.Module.IEC103.Workers.ExtendedPlatform;
using Studio.View.Controls.Dialog;
using Studio.Logger;
using Studio.Registry;
using System.Linq;
using System.Xml.Serialization;
using System.Collections.ObjectModel;
using Studio.View.Panel.Explorer;
using Studio.Data.Model.Events;
using Studio.Data.Model.Configuration;
using Studio.View.Library.Classes;
using Studio.View.Module.Systems.Workers;
using Studio.View.Module.Systems.Dialogs;
using System.ServiceProcess;
using Studio.View.Module.Security.Dialogs;
using Studio.View.Module.Systems.TLV;
using System.Text;
using Studio.View.Module.Systems.Managers;
using Studio.Data.Driver.Utilities;
using Studio.Data.Library.Device.Connection;
using Utils = Studio.View.Module.General.Utils;

#endregion

namespace Studio.View.Module.Systems
{
    /// <summary>
    /// Implementation of the view module which interface with User
    /// </summary>
    public sealed class ViewModule : AbstractViewModule
    {
        /// <summary>
        /// Filled through the ServiceInjection attribute rather than the constructor. Its
        /// LogOnDeviceList is read before removing or deleting a storage, cleared after a removal
        /// or delete that was not cancelled, and emptied device by device by LogOffDevices.
        /// </summary>
        [ServiceInjection(typeof(IDeviceConnectionManager))]
        public IDeviceConnectionManager DeviceConnectionManager { get; set; }

        /// <summary>
        /// Save-dialog filter used only by OnExportDevicesList, paired there with the default
        /// extension "XLS".
        /// </summary>
        const string ExcelFilter = "Microsoft excel (*.xls)|*.xls";

        /// <summary>
        /// Items placed in the main page's File menu. Each is created in
        /// InitializeMainPageMenuItems, given text in ChangeMainPageLanguage, installed and bound
        /// to a command in OnInstallMainPageShortcuts, and toggled in OnSelectionChange; the MRU
        /// item's drop-down is rebuilt by UpdateMRUSystems.
        /// </summary>
        ToolStripMenuItem mNewSystemTSMI;
        ToolStripMenuItem mOpenSystemTSMI;
        ToolStripMenuItem mDeleteSystemTSMI;
        ToolStripMenuItem mCloseSystemTSMI;
        ToolStripSeparator mSystemRecentItemsTSS;
        ToolStripMenuItem mExportSystemTSMI;
        ToolStripMenuItem mExportDevicesListTSMI;
        ToolStripMenuItem mCompactSystemTSMI;
        ToolStripMenuItem mSynchronizeSystemTSMI;
        ToolStripMenuItem mConvertSettingsFiles;
        ToolStripMenuItem mExportDataModelsTSMI;
        ToolStripMenuItem mImportDataModelsTSMI;
        ToolStripMenuItem mUpdateDataModelsTSMI;
        ToolStripMenuItem mImportSystemElementsTSMI;
        ToolStripMenuItem mImportSclFileTSMI;
        ToolStripSeparator mImportExportTSS;
        ToolStripMenuItem mMRUSystemsTSMI;

        /// <summary>
        /// Start-page counterparts of the main-page items, kept in step by the methods whose names
        /// end in StartPage or SP. There is no start-page item for converting settings files.
        /// </summary>
        ToolStripMenuItem mSPNewSystemTSMI;
        ToolStripMenuItem mSPOpenSystemTSMI;
        ToolStripMenuItem mSPDeleteSystemTSMI;
        ToolStripMenuItem mSPCloseSystemTSMI;
        ToolStripSeparator mSPSystemRecentItemsTSS;
        ToolStripMenuItem mSPExportSystemTSMI;
        ToolStripMenuItem mSPExportDevicesListTSMI;
        ToolStripMenuItem mSPCompactSystemTSMI;
        ToolStripMenuItem mSPSynchronizeSystemTSMI;
        ToolStripMenuItem mSPExportDataModelsTSMI;
        ToolStripMenuItem mSPImportDataModelsTSMI;
        ToolStripMenuItem mSPUpdateDataModelsTSMI;
        ToolStripMenuItem mSPImportSystemElementsTSMI;
        ToolStripMenuItem mSPImportSclFileTSMI;
        ToolStripSeparator mSPImportExportTSS;
        ToolStripMenuItem mSPMRUSystemsTSMI;

        /// <summary>
        /// Set once Dispose(true) has run, so later calls to Dispose return at once instead of
        /// disposing the menu items a second time.
        /// </summary>
        bool mDisposed;

        /// <summary>
        /// Matches the three-argument ImportSystemToLocation so that method can re-invoke itself on
        /// the UI thread through Control.Invoke with an object array of the same three values.
        /// </summary>
        delegate void ImportSystemCallback(string pathToArchive, TLVElement dstElement, SystemStructureLevelEnum level);

        /// <summary>
        /// The constructor
        /// </summary>
        public ViewModule()
        {
            // Both item sets must exist before the MRU events are hooked, because the handlers
            // rebuild the drop-downs of mMRUSystemsTSMI and mSPMRUSystemsTSMI and would
            // dereference null fields otherwise.
            InitializeMainPageMenuItems();
            InitializeStartPageMenuItems();

            // The same handler serves additions and removals; either one rebuilds both
            // recent-systems menus from the whole MRUSystems collection, so the order of MRU
            // events does not matter.
            MRUSystems.Instance.ItemRemoved += OnMRUItemAction;
            MRUSystems.Instance.ItemAdded += OnMRUItemAction;
            // Gives every item its localized text at construction; the ChangeLanguage command
            // handler calls the same method again later. Data-facade and remote-control events are
            // wired separately in OnInstall.
            ChangeLanguage();
        }

        /// <summary>
        /// Creates the start-page items and sets their icons, names and initial enabled and visible
        /// state. Texts are filled in later by ChangeStartPageLanguage.
        /// </summary>
        private void InitializeStartPageMenuItems()
        {
            mSPNewSystemTSMI = new ToolStripMenuItem();
            mSPOpenSystemTSMI = new ToolStripMenuItem();
            mSPDeleteSystemTSMI = new ToolStripMenuItem();
            mSPCloseSystemTSMI = new ToolStripMenuItem();
            mSPExportSystemTSMI = new ToolStripMenuItem();
            mSPExportDevicesListTSMI = new ToolStripMenuItem();
            mSPCompactSystemTSMI = new ToolStripMenuItem();
            mSPSynchronizeSystemTSMI = new ToolStripMenuItem();
            mSPExportDataModelsTSMI = new ToolStripMenuItem();
            mSPImportDataModelsTSMI = new ToolStripMenuItem();
            mSPUpdateDataModelsTSMI = new ToolStripMenuItem();
            mSPImportSystemElementsTSMI = new ToolStripMenuItem();
            mSPImportSclFileTSMI = new ToolStripMenuItem();
            mSPImportExportTSS = new ToolStripSeparator();
            mSPMRUSystemsTSMI = new ToolStripMenuItem();
            mSPSystemRecentItemsTSS = new ToolStripSeparator();

            mSPNewSystemTSMI.Image = Properties.Resources.System16;
            // Most start-page items reuse the Name of the matching main-page item, so a lookup by
            // name does not tell the two sets apart; the synchronize item is the one exception.
            mSPNewSystemTSMI.Name = "mNewSystemTSMI";
            mSPOpenSystemTSMI.Image = Properties.Resources.MoveToFolderHS;
            mSPOpenSystemTSMI.Name = "mOpenSystemTSMI";
            mSPDeleteSystemTSMI.Image = Properties.Resources.DeleteHS;
            mSPDeleteSystemTSMI.Name = "mDeleteSystemTSMI";
            // Delete and Close start disabled; OnSelectionChangeStartPage enables them once the
            // main container holds a storage.
            mSPDeleteSystemTSMI.Enabled = false;
            mSPCloseSystemTSMI.Image = Properties.Resources.DeleteFolderHS;
            mSPCloseSystemTSMI.Name = "mCloseSystemTSMI";
            mSPCloseSystemTSMI.Enabled = false;
            mSPCloseSystemTSMI.Image = Properties.Resources.DeleteFolderHS;
            mSPExportSystemTSMI.Image = Properties.Resources.MoveToFolderHS;
            mSPExportSystemTSMI.Name = "mExportSystemTSMI";
            mSPExportDevicesListTSMI.Image = Properties.Resources.MoveToFolderHS;
            mSPExportDevicesListTSMI.Name = "mExportDevicesListTSMI";
            mSPCompactSystemTSMI.Name = "mCompactSystemTSMI";
            mSPCompactSystemTSMI.Image = Properties.Resources.CompactSystem;
            mSPSynchronizeSystemTSMI.Name = "mSPSynchronizeSystemTSMI";
            mSPSynchronizeSystemTSMI.Image = Properties.Resources.SynchronizeSystem;
            mSPExportDataModelsTSMI.Name = "mExportDataModelsTSMI";
            mSPImportDataModelsTSMI.Name = "mImportDataModelsTSMI";
            mSPUpdateDataModelsTSMI.Name = "mUpdateDataModelsTSMI";
            mSPImportSystemElementsTSMI.Image = Properties.Resources.MoveToFolderHS;
            mSPImportSystemElementsTSMI.Name = "mImportSystemTSMI";
            mSPImportSclFileTSMI.Name = "mImportSclFileTSMI";
            mSPImportSclFileTSMI.Image = Properties.Resources.DownloadHS;
            mSPImportExportTSS.Name = "mImportExportTSS";
            // Evaluated once here from the three items' Available values at creation; later
            // changes to those items do not update the separator.
            mSPImportExportTSS.Available = mSPImportSystemElementsTSMI.Available || mSPExportSystemTSMI.Available || mSPCompactSystemTSMI.Available;
            mSPMRUSystemsTSMI.Name = "mMRUSystemsTSMI";
            // The recent-systems entry and its separator start hidden. UpdateSPMRUSystems shows
            // the entry when the MRU list has at least one path.
            mSPMRUSystemsTSMI.Available = false;
            mSPSystemRecentItemsTSS.Name = "mSystemRecentItemsTSS";
            mSPSystemRecentItemsTSS.Available = false;
        }

        /// <summary>
        /// Same set-up as InitializeStartPageMenuItems for the main page, plus the settings-file
        /// conversion item, which exists only here.
        /// </summary>
        private void InitializeMainPageMenuItems()
        {
            mNewSystemTSMI = new ToolStripMenuItem();
            mOpenSystemTSMI = new ToolStripMenuItem();
            mDeleteSystemTSMI = new ToolStripMenuItem();
            mCloseSystemTSMI = new ToolStripMenuItem();
            mExportSystemTSMI = new ToolStripMenuItem();
            mExportDevicesListTSMI = new ToolStripMenuItem();
            mCompactSystemTSMI = new ToolStripMenuItem();
            mSynchronizeSystemTSMI = new ToolStripMenuItem();
            mConvertSettingsFiles = new ToolStripMenuItem();
            mExportDataModelsTSMI = new ToolStripMenuItem();
            mImportDataModelsTSMI = new ToolStripMenuItem();
            mUpdateDataModelsTSMI = new ToolStripMenuItem();
            mImportSystemElementsTSMI = new ToolStripMenuItem();
            mImportSclFileTSMI = new ToolStripMenuItem();
            mImportExportTSS = new ToolStripSeparator();
            mMRUSystemsTSMI = new ToolStripMenuItem();
            mSystemRecentItemsTSS = new ToolStripSeparator();

            mNewSystemTSMI.Image = Properties.Resources.System16;
            mNewSystemTSMI.Name = "mNewSystemTSMI";
            mOpenSystemTSMI.Image = Properties.Resources.MoveToFolderHS;
            mOpenSystemTSMI.Name = "mOpenSystemTSMI";
            mDeleteSystemTSMI.Image = Properties.Resources.DeleteHS;
            mDeleteSystemTSMI.Name = "mDeleteSystemTSMI";
            mDeleteSystemTSMI.Enabled = false;
            mCloseSystemTSMI.Name = "mCloseSystemTSMI";
            mCloseSystemTSMI.Enabled = false;
            mCloseSystemTSMI.Image = Properties.Resources.DeleteFolderHS;
            mExportSystemTSMI.Image = Properties.Resources.MoveToFolderHS;
            mExportSystemTSMI.Name = "mExportSystemTSMI";
            mExportDevicesListTSMI.Name = "mExportDevicesListTSMI";
            mExportDevicesListTSMI.Image = Properties.Resources.MoveToFolderHS;
            mCompactSystemTSMI.Name = "mCompactSystemTSMI";
            mCompactSystemTSMI.Image = Properties.Resources.CompactSystem;
            mSynchronizeSystemTSMI.Name = "mSynchronizeSystemTSMI";
            mSynchronizeSystemTSMI.Image = Properties.Resources.SynchronizeSystem;
            mConvertSettingsFiles.Name = "mConvertSettingsFiles";
            mExportDataModelsTSMI.Name = "mExportDataModelsTSMI";
            mImportDataModelsTSMI.Name = "mImportDataModelsTSMI";
            mUpdateDataModelsTSMI.Name = "mUpdateDataModelsTSMI";
            mImportSystemElementsTSMI.Image = Properties.Resources.MoveToFolderHS;
            mImportSystemElementsTSMI.Name = "mImportSystemTSMI";
            mImportSclFileTSMI.Name = "mImportSclFileTSMI";
            mImportSclFileTSMI.Image = Properties.Resources.DownloadHS;
            mImportExportTSS.Name = "mImportExportTSS";
            mImportExportTSS.Available = mImportSystemElementsTSMI.Available || mExportSystemTSMI.Available || mCompactSystemTSMI.Available;
            mMRUSystemsTSMI.Name = "mMRUSystemsTSMI";
            mMRUSystemsTSMI.Available = false;
            mSystemRecentItemsTSS.Name = "mSystemRecentItemsTSS";
            mSystemRecentItemsTSS.Available = false;

        }

        /// <summary>
        /// Reacts to a command line passed on through the remote-control service. The first element
        /// must be this application's executable path; the remaining elements are tried one at a
        /// time as files to open.
        /// </summary>
        void OnRemoteControlSeviceCommandLineUpdated(object sender, CommandLineUpdatedEventArgs e)
        {
            string[] commandLineArgs = e.Content;

            // Needs the executable path plus at least one file argument; a single-element line has
            // nothing to open.
            if (commandLineArgs.Length < 2)
                return;

            // Case-insensitive comparison against Application.ExecutablePath, so a command line
            // meant for a different executable is ignored.
            if (!string.Equals(Application.ExecutablePath, commandLineArgs[0], StringComparison.OrdinalIgnoreCase))
                return;

            // Stops at the first argument that is handled and marks the event handled; a missing
            // or unrecognised file returns false and the next argument is tried.
            for (int index = 1; index < commandLineArgs.Length && !e.Handled; index++)
                e.Handled = HandleRemoteControlServiceCommandLineArgument(commandLineArgs[index]);
        }

        /// <summary>
        /// Returns true when the argument was a system archive (imported at system level) or a
        /// system file (opened); returns false for a missing file after warning the user, and for
        /// any other extension without a message.
        /// </summary>
        bool HandleRemoteControlServiceCommandLineArgument(string argument)
        {
            FileInfo argumentFileInfo = new FileInfo(argument);
            if (!argumentFileInfo.Exists)
            {
                // The warning shows the resolved full path, so a relative argument is reported as
                // it was resolved by FileInfo.
                string message = string.Format("{0}: {1}", LanguageResources.GetString("FileNotExistOnDisk"), argumentFileInfo.FullName);
                StudioMessageBox.Show(ServicesManager.Get<IApplicationController>().GetActiveForm(), message, LanguageResources.GetString("Warning"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                return false;
            }

            // FileInfo.Extension keeps the leading dot, while the settings hold bare extensions;
            // for "Plant.abc" the value ".abc" becomes "abc" before the comparison.
            string argumentExtension = argumentFileInfo.Extension;
            if (argumentExtension.StartsWith("."))
                argumentExtension = argumentExtension.Remove(0, 1);

            String[] extArch = {Studio.Settings.Properties.Settings.Default.OldFileExtenstionSystemArchive, Studio.Settings.Properties.Settings.Default.FileExtenstionSystemArchive};
            // Archive extensions are tested before system extensions, both the old and the current
            // setting, using the case-insensitive CheckExtension.
            if (CheckExtension(argumentExtension, extArch))
            {
                ImportSystemToLocation(argumentFileInfo.FullName, SystemStructureLevelEnum.System);
                return true;
            }
            String[] ext = {Studio.Settings.Properties.Settings.Default.OldFileExtenstionSystem, Studio.Settings.Properties.Settings.Default.FileExtenstionSystem};
            if (CheckExtension(argumentExtension, ext))
            {
                OpenSystem(argumentFileInfo.FullName);
                return true;
            }

            // An existing file with an unrelated extension is left to the caller, which moves on
            // to the next argument.
            return false;
        }

        /// <summary>
        /// Rebuilds both recent-systems drop-downs from the current MRU collection; the event
        /// payload itself is not used.
        /// </summary>
        public void OnMRUItemAction(object sender, EventArgs<MRUData> e)
        {
            UpdateMRUSystems();
            UpdateSPMRUSystems();
        }

        /// <summary>
        /// Runs once the data facade reports it is initialized. It fills the recent-systems menus,
        /// then looks for a system or archive file among the process's own arguments, and otherwise
        /// may reopen the most recent system when the restore settings allow it.
        /// </summary>
        void OnDataFacadeInitialized(object sender, EventArgs e)
        {
            UpdateMRUSystems();
            UpdateSPMRUSystems();
            // Environment.GetCommandLineArgs includes the executable path as its first element;
            // that entry is an existing file but its extension matches neither setting, so it
            // falls through the checks below.
            string[] args = Environment.GetCommandLineArgs();

            if (args != null)
            {
                foreach (string arg in args)
                {
                    string path = arg.Trim();

                    // Skips any argument containing characters that path APIs reject, so
                    // File.Exists and Path.GetExtension below are not given an invalid path.
                    if (path.IndexOfAny(Path.GetInvalidPathChars()) >= 0) 
                        continue;
                    if (!File.Exists(path))
                        continue;

                    string extension = Path.GetExtension(path);

                    // Path.GetExtension returns the dotted extension, and EndsWith ignores case;
                    // with a setting of "abc", an argument "C:\Work\Plant.ABC" gives ".ABC", which
                    // ends with "abc" and is opened as a system.
                    if ((extension != null) && extension.EndsWith(Studio.Settings.Properties.Settings.Default.FileExtenstionSystem, StringComparison.InvariantCultureIgnoreCase))
                    {
                        // The studio is locked before opening, and the method returns at once, so
                        // only the first matching argument is acted on and the restore step below
                        // is skipped.
                        CommandManager.GetCommand("LockStudioSimple").Execute();
                        OpenSystem(path);
                        return;
                    }

                    if ((extension != null) && extension.EndsWith(Studio.Settings.Properties.Settings.Default.FileExtenstionSystemArchive, StringComparison.InvariantCultureIgnoreCase))
                    {
                        CommandManager.GetCommand("LockStudioSimple").Execute();
                        ImportSystemToLocation(path, SystemStructureLevelEnum.System);
                        return;
                    }
                }
            }

            // Reopens the first MRU entry only when both restore settings are true and the MRU
            // list is not empty; OpenSystem itself reports a missing file and offers to drop it
            // from the list.
            if (Studio.Settings.Properties.Settings.Default.RestoreProject
                && Studio.Settings.Properties.Settings.Default.RestoreProjectReady
                && MRUSystems.Instance.Collection.Length > 0)
            {
                CommandManager.GetCommand("LockStudioSimple").Execute();
                OpenSystem(MRUSystems.Instance.Collection[0].Path);   
            }

            // unlock studio
            CommandManager.GetCommand("UnlockStudio").Execute();
        }

        /// <summary>
        /// Rebuilds the main page's recent-systems drop-down from MRUSystems. It re-enters itself
        /// through the owning strip's Invoke when called off the UI thread, and logs any exception
        /// instead of letting it reach the MRU event raiser.
        /// </summary>
        void UpdateMRUSystems()
        {
            // Owner is null until the item is placed on a strip; in that case no marshalling is
            // possible and the rebuild runs on the calling thread.
            if (mMRUSystemsTSMI.Owner != null && mMRUSystemsTSMI.Owner.InvokeRequired)
            {
                mMRUSystemsTSMI.Owner.Invoke(new MethodInvoker(UpdateMRUSystems));
                return;
            }

            try
            {
                // Detaches the click handler from the old items before clearing them, so the
                // discarded items no longer reference this module's handler.
                foreach (ToolStripMenuItem tsmi in mMRUSystemsTSMI.DropDownItems)
                {
                    tsmi.Click -= OnMRUItemClick;
                }

                mMRUSystemsTSMI.DropDownItems.Clear();

                foreach (MRUData mruData in MRUSystems.Instance.Collection)
                {
                    // The visible text is the file name without folder or extension;
                    // "C:\Systems\Plant.abc" shows as "Plant", while the tooltip carries the MRU
                    // date and the full path.
                    ToolStripMenuItem tsmi = new ToolStripMenuItem(Path.GetFileNameWithoutExtension(mruData.Path));

                    tsmi.Click += OnMRUItemClick;
                    // OnMRUItemClick reads the path back from Tag, so Tag must hold the full path
                    // string.
                    tsmi.Tag = mruData.Path;
                    tsmi.ToolTipText = String.Format("{0}: {1}", mruData.Date, mruData.Path);
                    mMRUSystemsTSMI.DropDownItems.Add(tsmi);
                }

                // The entry is shown only while the list has at least one item; an empty MRU
                // collection hides it.
                mMRUSystemsTSMI.Available = mMRUSystemsTSMI.DropDownItems.Count > 0;
            }
            catch (Exception e)
            {
                // Errors are only written to the event log; the drop-down may be left partly
                // rebuilt.
                EventLogger.Instance.WriteException(e);
            }
        }

        /// <summary>
        /// Start-page twin of UpdateMRUSystems, using mSPMRUSystemsTSMI and the same OnMRUItemClick
        /// handler.
        /// </summary>
        void UpdateSPMRUSystems()
        {
            if (mSPMRUSystemsTSMI.Owner != null && mSPMRUSystemsTSMI.Owner.InvokeRequired)
            {
                mSPMRUSystemsTSMI.Owner.Invoke(new MethodInvoker(UpdateSPMRUSystems));
                return;
            }

            try
            {
                foreach (ToolStripMenuItem tsmi in mSPMRUSystemsTSMI.DropDownItems)
                {
                    tsmi.Click -= OnMRUItemClick;
                }

                mSPMRUSystemsTSMI.DropDownItems.Clear();

                foreach (MRUData mruData in MRUSystems.Instance.Collection)
                {
                    ToolStripMenuItem tsmi = new ToolStripMenuItem(Path.GetFileNameWithoutExtension(mruData.Path));

                    tsmi.Click += OnMRUItemClick;
                    tsmi.Tag = mruData.Path;
                    tsmi.ToolTipText = String.Format("{0}: {1}", mruData.Date, mruData.Path);
                    mSPMRUSystemsTSMI.DropDownItems.Add(tsmi);
                }

                mSPMRUSystemsTSMI.Available = mSPMRUSystemsTSMI.DropDownItems.Count > 0;
            }
            catch (Exception e)
            {
                EventLogger.Instance.WriteException(e);
            }
        }

        /// <summary>
        /// Shared click handler for the recent-systems items of both menus. It ignores a sender
        /// that is not a menu item or has no Tag and otherwise opens the path stored in Tag;
        /// OpenSystem returns early for a null or empty path.
        /// </summary>
        void OnMRUItemClick(object sender, EventArgs e)
        {
            var tsmi = sender as ToolStripMenuItem;

            if (tsmi == null)
                return;

            if (tsmi.Tag == null)
                return;

            OpenSystem(tsmi.Tag as string);
        }

        /// <summary>
        /// Gets the name
        /// </summary>
        public override string Name
        {
            // Fixed identifier of this module, independent of the display language.
            get { return "SystemViewModule"; }
        }

        /// <summary>
        /// Installs the module into Studio
        /// </summary>
        protected override void OnInstall()
        {
            // Data-facade, storage-password, selection and remote-control events are subscribed
            // here, where the DataFacade and RemoteControl members are used, rather than in the
            // constructor.
            DataFacade.Initialized += OnDataFacadeInitialized;
            DataFacade.MainContainer.PasswordNeeded += OnStorageDatabasePasswordNeeded;
            DataFacade.SelectionChanged += OnSelectionChanged;
            RemoteControl.CommandLineUpdated += OnRemoteControlSeviceCommandLineUpdated;

            // Main-page items are installed first, then the start-page items, each set also being
            // bound to its commands.
            OnInstallMainPageShortcuts();
            OnInstallStartPageShortcuts();
        }

        /// <summary>
        /// Hands each start-page item to InstallSubShortcutStartPage with the same parent and
        /// anchor names, in menu order, then adds it as an invoker of the command it represents.
        /// </summary>
        private void OnInstallStartPageShortcuts()
        {
            InstallSubShortcutStartPage(mSPNewSystemTSMI, "mFileTSMI", "mExitTSS", 0);
            InstallSubShortcutStartPage(mSPOpenSystemTSMI, "mFileTSMI", "mExitTSS", 0);
            InstallSubShortcutStartPage(mSPDeleteSystemTSMI, "mFileTSMI", "mExitTSS", 0);
            InstallSubShortcutStartPage(mSPCloseSystemTSMI, "mFileTSMI", "mExitTSS", 0);
            InstallSubShortcutStartPage(mSPCompactSystemTSMI, "mFileTSMI", "mExitTSS", 0);
            InstallSubShortcutStartPage(mSPSynchronizeSystemTSMI, "mFileTSMI", "mExitTSS", 0);
            InstallSubShortcutStartPage(mSPImportExportTSS, "mFileTSMI", "mExitTSS", 0);
            InstallSubShortcutStartPage(mSPExportSystemTSMI, "mFileTSMI", "mExitTSS", 0);
            InstallSubShortcutStartPage(mSPExportDevicesListTSMI, "mFileTSMI", "mExitTSS", 0);
            InstallSubShortcutStartPage(mSPExportDataModelsTSMI, "mFileTSMI", "mExitTSS", 0);
            InstallSubShortcutStartPage(mSPImportSystemElementsTSMI, "mFileTSMI", "mExitTSS", 0);
            InstallSubShortcutStartPage(mSPImportDataModelsTSMI, "mFileTSMI", "mExitTSS", 0);
            InstallSubShortcutStartPage(mSPImportSclFileTSMI, "mFileTSMI", "mExitTSS", 0);
            InstallSubShortcutStartPage(mSPUpdateDataModelsTSMI, "mFileTSMI", "mExitTSS", 0);
            InstallSubShortcutStartPage(mSPSystemRecentItemsTSS, "mFileTSMI", "mExitTSS", 0);
            InstallSubShortcutStartPage(mSPMRUSystemsTSMI, "mFileTSMI", "mExitTSS", 0);

            // associated with commands
            CommandManager.GetCommand("NodeNewStorage").InvokerAdd(mSPNewSystemTSMI);
            // The start page binds the same command names as the main page except
            // ConvertSettingsFiles, which has no start-page item.
            CommandManager.GetCommand("NodeAttachStorage").InvokerAdd(mSPOpenSystemTSMI);
            CommandManager.GetCommand("NodeDeleteStorage").InvokerAdd(mSPDeleteSystemTSMI);
            CommandManager.GetCommand("NodeRemoveStorage").InvokerAdd(mSPCloseSystemTSMI);
            CommandManager.GetCommand("NodeExportSystem").InvokerAdd(mSPExportSystemTSMI);
            CommandManager.GetCommand("NodeExportDevicesList").InvokerAdd(mSPExportDevicesListTSMI);
            CommandManager.GetCommand("NodeCompactStorage").InvokerAdd(mSPCompactSystemTSMI);
            CommandManager.GetCommand("SynchronizeSystem").InvokerAdd(mSPSynchronizeSystemTSMI);
            CommandManager.GetCommand("NodeExportDataModelsForRoot").InvokerAdd(mSPExportDataModelsTSMI);
            CommandManager.GetCommand("NodeImportDataModelsForRoot").InvokerAdd(mSPImportDataModelsTSMI);
            CommandManager.GetCommand("NodeUpdateDataModelsForRoot").InvokerAdd(mSPUpdateDataModelsTSMI);
            CommandManager.GetCommand("NodeSystemImportSystemElementsForRoot").InvokerAdd(mSPImportSystemElementsTSMI);
            CommandManager.GetCommand("OnSCLImport").InvokerAdd(mSPImportSclFileTSMI);
        }

        /// <summary>
        /// Main-page counterpart of OnInstallStartPageShortcuts; it also installs and binds the
        /// settings-file conversion item.
        /// </summary>
        private void OnInstallMainPageShortcuts()
        {
            InstallSubShortcut(mNewSystemTSMI, "mFileTSMI", "mExitTSS", 0);
            InstallSubShortcut(mOpenSystemTSMI, "mFileTSMI", "mExitTSS", 0);
            InstallSubShortcut(mDeleteSystemTSMI, "mFileTSMI", "mExitTSS", 0);
            InstallSubShortcut(mCloseSystemTSMI, "mFileTSMI", "mExitTSS", 0);
            InstallSubShortcut(mCompactSystemTSMI, "mFileTSMI", "mExitTSS", 0);
            InstallSubShortcut(mSynchronizeSystemTSMI, "mFileTSMI", "mExitTSS", 0);
            InstallSubShortcut(mConvertSettingsFiles, "mFileTSMI", "mExitTSS", 0);
            InstallSubShortcut(mImportExportTSS, "mFileTSMI", "mExitTSS", 0);
            InstallSubShortcut(mExportSystemTSMI, "mFileTSMI", "mExitTSS", 0);
            InstallSubShortcut(mExportDevicesListTSMI, "mFileTSMI", "mExitTSS", 0);            
            InstallSubShortcut(mExportDataModelsTSMI, "mFileTSMI", "mExitTSS", 0);
            InstallSubShortcut(mImportSystemElementsTSMI, "mFileTSMI", "mExitTSS", 0);
            InstallSubShortcut(mImportDataModelsTSMI, "mFileTSMI", "mExitTSS", 0);
            InstallSubShortcut(mImportSclFileTSMI, "mFileTSMI", "mExitTSS", 0);
            InstallSubShortcut(mUpdateDataModelsTSMI, "mFileTSMI", "mExitTSS", 0);            
            InstallSubShortcut(mSystemRecentItemsTSS, "mFileTSMI", "mExitTSS", 0);
            InstallSubShortcut(mMRUSystemsTSMI, "mFileTSMI", "mExitTSS", 0);
            
            // associated with commands
            CommandManager.GetCommand("NodeNewStorage").InvokerAdd(mNewSystemTSMI);
            CommandManager.GetCommand("NodeAttachStorage").InvokerAdd(mOpenSystemTSMI);
            CommandManager.GetCommand("NodeDeleteStorage").InvokerAdd(mDeleteSystemTSMI);
            CommandManager.GetCommand("NodeRemoveStorage").InvokerAdd(mCloseSystemTSMI);
            CommandManager.GetCommand("NodeExportSystem").InvokerAdd(mExportSystemTSMI);
            CommandManager.GetCommand("NodeExportDevicesList").InvokerAdd(mExportDevicesListTSMI);
            CommandManager.GetCommand("NodeCompactStorage").InvokerAdd(mCompactSystemTSMI);
            CommandManager.GetCommand("SynchronizeSystem").InvokerAdd(mSynchronizeSystemTSMI);
            CommandManager.GetCommand("ConvertSettingsFiles").InvokerAdd(mConvertSettingsFiles);
            CommandManager.GetCommand("NodeExportDataModelsForRoot").InvokerAdd(mExportDataModelsTSMI);
            CommandManager.GetCommand("NodeImportDataModelsForRoot").InvokerAdd(mImportDataModelsTSMI);
            CommandManager.GetCommand("NodeUpdateDataModelsForRoot").InvokerAdd(mUpdateDataModelsTSMI);
            CommandManager.GetCommand("NodeSystemImportSystemElementsForRoot").InvokerAdd(mImportSystemElementsTSMI);
            CommandManager.GetCommand("OnSCLImport").InvokerAdd(mImportSclFileTSMI);
        }


        /// <summary>
        /// Uninstalls module from Studio
        /// </summary>
        protected override void OnUninstall()
        {
            // Removes the password, selection and command-line handlers that OnInstall added, then
            // detaches both item sets from their commands and from the menus.
            DataFacade.MainContainer.PasswordNeeded -= OnStorageDatabasePasswordNeeded;
            DataFacade.SelectionChanged -= OnSelectionChanged;
            RemoteControl.CommandLineUpdated -= OnRemoteControlSeviceCommandLineUpdated;

            OnUninstallMainPageShortcuts();
            OnUninstallStartPageShortcuts();
        }

        /// <summary>
        /// Unbinds each main-page item from its command before removing it from the File menu,
        /// mirroring OnInstallMainPageShortcuts in reverse.
        /// </summary>
        private void OnUninstallMainPageShortcuts()
        {
            // disassociate from commands
            CommandManager.GetCommand("NodeNewStorage").InvokerRemove(mNewSystemTSMI);
            CommandManager.GetCommand("NodeAttachStorage").InvokerRemove(mOpenSystemTSMI);
            CommandManager.GetCommand("NodeDeleteStorage").InvokerRemove(mDeleteSystemTSMI);
            CommandManager.GetCommand("NodeRemoveStorage").InvokerRemove(mCloseSystemTSMI);
            CommandManager.GetCommand("NodeExportSystem").InvokerRemove(mExportSystemTSMI);
            CommandManager.GetCommand("SynchronizeSystem").InvokerRemove(mSynchronizeSystemTSMI);
            CommandManager.GetCommand("ConvertSettingsFiles").InvokerRemove(mConvertSettingsFiles);
            CommandManager.GetCommand("NodeExportDevicesList").InvokerRemove(mExportDevicesListTSMI);
            CommandManager.GetCommand("NodeExportDataModelsForRoot").InvokerRemove(mExportDataModelsTSMI);
            CommandManager.GetCommand("NodeImportDataModelsForRoot").InvokerRemove(mImportDataModelsTSMI);
            CommandManager.GetCommand("NodeUpdateDataModelsForRoot").InvokerRemove(mUpdateDataModelsTSMI);
            CommandManager.GetCommand("NodeSystemImportSystemElementsForRoot").InvokerRemove(mImportSystemElementsTSMI);
            CommandManager.GetCommand("OnSCLImport").InvokerRemove(mImportSclFileTSMI);

            // uninstall shortcuts
            UninstallSubShortcut(mNewSystemTSMI, "mFileTSMI");
            UninstallSubShortcut(mOpenSystemTSMI, "mFileTSMI");
            UninstallSubShortcut(mDeleteSystemTSMI, "mFileTSMI");
            UninstallSubShortcut(mCloseSystemTSMI, "mFileTSMI");
            UninstallSubShortcut(mExportDataModelsTSMI, "mFileTSMI");
            UninstallSubShortcut(mImportDataModelsTSMI, "mFileTSMI");
            UninstallSubShortcut(mUpdateDataModelsTSMI, "mFileTSMI");
            UninstallSubShortcut(mImportExportTSS, "mFileTSMI");
            UninstallSubShortcut(mImportSclFileTSMI, "mFileTSMI");
            UninstallSubShortcut(mExportSystemTSMI, "mFileTSMI");
            UninstallSubShortcut(mExportDevicesListTSMI, "mFileTSMI");
            UninstallSubShortcut(mCompactSystemTSMI, "mFileTSMI");
            UninstallSubShortcut(mSynchronizeSystemTSMI, "mFileTSMI");
            UninstallSubShortcut(mConvertSettingsFiles, "mFileTSMI");
            UninstallSubShortcut(mImportSystemElementsTSMI, "mFileTSMI");            
            UninstallSubShortcut(mSystemRecentItemsTSS, "mFileTSMI");            
            UninstallSubShortcut(mMRUSystemsTSMI, "mFileTSMI");
        }

        /// <summary>
        /// Start-page mirror of OnUninstallMainPageShortcuts, using the StartPage variants of the
        /// base-class calls.
        /// </summary>
        private void OnUninstallStartPageShortcuts()
        {
            // disassociate from commands
            CommandManager.GetCommand("NodeNewStorage").InvokerRemove(mSPNewSystemTSMI);
            CommandManager.GetCommand("NodeAttachStorage").InvokerRemove(mSPOpenSystemTSMI);
            CommandManager.GetCommand("NodeDeleteStorage").InvokerRemove(mSPDeleteSystemTSMI);
            CommandManager.GetCommand("NodeRemoveStorage").InvokerRemove(mSPCloseSystemTSMI);
            CommandManager.GetCommand("NodeExportSystem").InvokerRemove(mSPExportSystemTSMI);
            CommandManager.GetCommand("SynchronizeSystem").InvokerRemove(mSPSynchronizeSystemTSMI);
            CommandManager.GetCommand("NodeExportDevicesList").InvokerRemove(mSPExportDevicesListTSMI);
            CommandManager.GetCommand("NodeExportDataModelsForRoot").InvokerRemove(mSPExportDataModelsTSMI);
            CommandManager.GetCommand("NodeImportDataModelsForRoot").InvokerRemove(mSPImportDataModelsTSMI);
            CommandManager.GetCommand("NodeUpdateDataModelsForRoot").InvokerRemove(mSPUpdateDataModelsTSMI);
            CommandManager.GetCommand("NodeSystemImportSystemElementsForRoot").InvokerRemove(mSPImportSystemElementsTSMI);
            CommandManager.GetCommand("OnSCLImport").InvokerRemove(mSPImportSclFileTSMI);

            // uninstall shortcuts
            UninstallSubShortcutStartPage(mSPNewSystemTSMI, "mFileTSMI");
            UninstallSubShortcutStartPage(mSPOpenSystemTSMI, "mFileTSMI");
            UninstallSubShortcutStartPage(mSPDeleteSystemTSMI, "mFileTSMI");
            UninstallSubShortcutStartPage(mSPCloseSystemTSMI, "mFileTSMI");
            UninstallSubShortcutStartPage(mSPExportDataModelsTSMI, "mFileTSMI");
            UninstallSubShortcutStartPage(mSPImportDataModelsTSMI, "mFileTSMI");
            UninstallSubShortcutStartPage(mSPUpdateDataModelsTSMI, "mFileTSMI");
            UninstallSubShortcutStartPage(mSPImportExportTSS, "mFileTSMI");
            UninstallSubShortcutStartPage(mSPExportSystemTSMI, "mFileTSMI");
            UninstallSubShortcutStartPage(mSPExportDevicesListTSMI, "mFileTSMI");
            UninstallSubShortcutStartPage(mSPCompactSystemTSMI, "mFileTSMI");
            UninstallSubShortcutStartPage(mSPImportSystemElementsTSMI, "mFileTSMI");
            UninstallSubShortcutStartPage(mSPSynchronizeSystemTSMI, "mFileTSMI");
            UninstallSubShortcutStartPage(mSPImportSclFileTSMI, "mFileTSMI");
            UninstallSubShortcutStartPage(mSPSystemRecentItemsTSS, "mFileTSMI");
            UninstallSubShortcutStartPage(mSPMRUSystemsTSMI, "mFileTSMI");
        }

        /// <summary>
        /// Recomputes the enabled and visible state of both item sets whenever the data facade's
        /// selection changes.
        /// </summary>
        void OnSelectionChanged(object sender, EventArgs<IElementProxy> e)
        {
            OnSelectionChange();
            OnSelectionChangeStartPage();
        }

        /// <summary>
        /// Updates the start-page items from the state of the current storage. It re-enters on the
        /// UI thread through the start-page menu strip when required; if that extension site is
        /// missing, it runs on the calling thread.
        /// </summary>
        void OnSelectionChangeStartPage()
        {
            MenuStrip mainMenuStrip = ExtenstionSites[KnownExtensionSites.StartPageMainMenuStrip] as MenuStrip;

            if (mainMenuStrip != null && mainMenuStrip.InvokeRequired)
            {
                mainMenuStrip.Invoke(new MethodInvoker(OnSelectionChangeStartPage));
                return;
            }

            // The helper is created per call and queried with the current storage, which may be
            // null when no system is open.
            Utils.NodesUtils nUtils = new Utils.NodesUtils();
            StorageProxy storage = GetCurrentStorageProxy();

            // Any element in the main container counts as an open system; GetCurrentStorageProxy
            // reads the same first element.
            bool storageIsOpened = DataFacade.MainContainer.Container.Elements.Count > 0;
            bool containsDevices = nUtils.ContainsDevices(storage);
            // True when the storage has no elements according to NodesUtils; export stays disabled
            // in that case even with a system open.
            bool containsOnlySystemArchives = !nUtils.ContainsElements(storage);
            // Data-model export and update need an open system and the data-model service to be
            // usable at root scope; the service check is skipped when no system is open because of
            // the short-circuit.
            bool enableDMSService = storageIsOpened && Utils.DmmsUtils.CanUseTorvatraService(DataFacade, Utils.DmmsUtils.DeviceScopeContext.dscRoot);
            
            // Export needs an open system that is not empty; compact, synchronize, delete, close
            // and SCL import need only an open system.
            mSPExportSystemTSMI.Enabled = storageIsOpened && !containsOnlySystemArchives;
            mSPCompactSystemTSMI.Enabled = storageIsOpened;
            mSPSynchronizeSystemTSMI.Enabled = storageIsOpened;
            mSPExportDevicesListTSMI.Enabled = containsDevices;
            mSPExportDataModelsTSMI.Enabled = enableDMSService;
            mSPUpdateDataModelsTSMI.Enabled = enableDMSService;
            // Importing data models is enabled whether or not a system is open; OnImportDataModels
            // does its own checks.
            mSPImportDataModelsTSMI.Enabled = true;
            mSPDeleteSystemTSMI.Enabled = storageIsOpened;
            mSPCloseSystemTSMI.Enabled = storageIsOpened;            
            mSPImportSclFileTSMI.Enabled = storageIsOpened;
            // The SCL import entry is hidden, not just disabled, when the data facade does not
            // support the IEC 61850 driver.
            mSPImportSclFileTSMI.Available = DataFacade.IsDriverSupported(ProtocolTypeEnum.IEC61850);
           
        }

        /// <summary>
        /// Main-page version of OnSelectionChangeStartPage, with the extra settings-file conversion
        /// item; the re-entry test uses the main menu strip.
        /// </summary>
        void OnSelectionChange()
        {
            MenuStrip mainMenuStrip = ExtenstionSites[KnownExtensionSites.MainMenuStrip] as MenuStrip;

            if (mainMenuStrip != null && mainMenuStrip.InvokeRequired)
            {
                mainMenuStrip.Invoke(new MethodInvoker(OnSelectionChange));
                return;
            }

            Utils.NodesUtils nUtils = new Utils.NodesUtils();
            StorageProxy storage = GetCurrentStorageProxy();

            bool storageIsOpened = DataFacade.MainContainer.Container.Elements.Count > 0;
            bool containsDevices = nUtils.ContainsDevices(storage);
            bool containsOnlySystemArchives = !nUtils.ContainsElements(storage);
            bool enableDMSService = storageIsOpened && Utils.DmmsUtils.CanUseTorvatraService(DataFacade, Utils.DmmsUtils.DeviceScopeContext.dscRoot);

            mExportSystemTSMI.Enabled = storageIsOpened && !containsOnlySystemArchives;
            mCompactSystemTSMI.Enabled = storageIsOpened;
            mSynchronizeSystemTSMI.Enabled = storageIsOpened;
            // Conversion needs both an open system and at least one device; the non-short-circuit
            // & gives the same result here because both operands are plain booleans.
            mConvertSettingsFiles.Enabled = (storageIsOpened & containsDevices);
            mExportDevicesListTSMI.Enabled = containsDevices;
            mExportDataModelsTSMI.Enabled = enableDMSService;
            mUpdateDataModelsTSMI.Enabled = enableDMSService;
            mImportDataModelsTSMI.Enabled = true;
            mDeleteSystemTSMI.Enabled = storageIsOpened;
            mCloseSystemTSMI.Enabled = storageIsOpened;
            mImportSclFileTSMI.Enabled = storageIsOpened;
            mImportSclFileTSMI.Available = DataFacade.IsDriverSupported(ProtocolTypeEnum.IEC61850);
        }

        /// <summary>
        /// Shows the password dialog seeded with the storage path and current password; OK writes
        /// the typed password back into the event args, any other result sets Canceled so the
        /// raiser can stop.
        /// </summary>
        private void ProcessDatabasePasswordDialog(PasswordEventArgs e)
        {
            using (DatabasePasswordDialog dlg = new DatabasePasswordDialog(e.Path, e.Password))
            {
                // The dialog is parented to the active form so it stays modal over the studio
                // window.
                if (dlg.ShowDialog(ServicesManager.Get<IApplicationController>().GetActiveForm()) == DialogResult.OK)
                    e.Password = dlg.Password;
                else
                    e.Canceled = true;
            }
        }

        /// <summary>
        /// Raised by the main container when a storage needs a password. Control.Invoke is
        /// synchronous, so when marshalling is needed the raiser still receives the filled-in args
        /// before it continues.
        /// </summary>
        void OnStorageDatabasePasswordNeeded(object sender, PasswordEventArgs e)
        {
            if (ServicesManager.Get<IApplicationController>().GetActiveForm().InvokeRequired)
                ServicesManager.Get<IApplicationController>().GetActiveForm().Invoke(new Action<PasswordEventArgs>(ProcessDatabasePasswordDialog), new Object[] { e });
            else
                ProcessDatabasePasswordDialog(e);
        }


        /// <summary>
        /// Loads a storage without offering a Cancel button in the progress dialog.
        /// </summary>
        private void LoadStorage(StorageProxy proxy)
        {
            LoadStorage(proxy, false);
        }

        /// <summary>
        /// Loads an attached storage through a Load worker and progress dialog. On success the
        /// container is refreshed and the storage selected; on cancel the storage is removed
        /// without a prompt.
        /// </summary>
        private void LoadStorage(StorageProxy proxy, bool cancelable)
        {
            if (proxy == null)
                return;

            DataStorage data = proxy.TypedData;

            // Nothing to do for a proxy without typed data or for a storage that is already
            // loaded, so repeated calls are harmless.
            if (data == null || data.IsLoaded)
                return;

            using (StorageOperationWorker worker = new StorageOperationWorker(DataFacade, proxy, StorageOperationWorker.StorageOperation.Load))
            using (ProgressDialog dlg = ProgressDialog.Create(LanguageResources.GetString("UpdatingConfiguration"), string.Format(LanguageResources.CultureInformation, "{0}: {1}", LanguageResources.GetString("Loading"), proxy.Name),
                                                                cancelable ? BackgroundChoiceButtons.Cancel : BackgroundChoiceButtons.Nothing, worker, true, false, false, false))
            {
                // NOTE: studio splash
                if (ServicesManager.Get<IApplicationController>().IsStartPageActive)
                {
                    // Switches away from the start page before the progress dialog starts, so the
                    // dialog is parented to the form that GetActiveForm returns after the swap.
                    ServicesManager.Get<IApplicationController>().SwapMainForm();
                }

                // Launch the worker
                dlg.Start(ServicesManager.Get<IApplicationController>().GetActiveForm());

                // Only a successful load pushes the data into the container and makes the storage
                // the selected element, which in turn fires the selection-change handlers.
                if (worker.Succeeded)
                {
                    DataFacade.MainContainer.UpdateAsync(data, data);
                    DataFacade.SelectedElement = proxy;
                }
                else if (worker.Canceled)
                {
                    // A cancelled load removes the storage without asking; a failed but not
                    // cancelled load leaves it attached and unloaded.
                    RemoveStorageWithoutQuestion(proxy);
                }
            }
        }

        /// <summary>
        /// Unloads a loaded storage: closes its open documents, logs out, runs an Unload worker,
        /// then reselects the proxy so the menus refresh.
        /// </summary>
        private void UnloadStorage(StorageProxy proxy)
        {
            if (proxy == null)
                return;

            DataStorage data = proxy.TypedData;

            // Only a loaded storage is unloaded; an unloaded one returns silently.
            if (data == null || !data.IsLoaded)
                return;

            // search for opened document
            List<Form> openedDocumentList = new List<Form>();
            // Collects every open document whose file belongs to this storage, comparing the
            // file's Storage with the proxy's data by reference.
            foreach (KeyValuePair<IFileProxy, Form> pair in FilesManager.OpenFiles)
            {
                if (pair.Key.Data.Storage == proxy.Data)
                {
                    IModificableDocumentView documentView = pair.Value as IModificableDocumentView;

                    // If any modifiable document declines its modification check, the whole unload
                    // stops before any document is closed, because closing happens only after the
                    // full scan.
                    if (documentView != null && !documentView.CheckModification())
                        return;

                    openedDocumentList.Add(pair.Value);
                }
            }

            // Closing goes over a read-only wrapper of the collected list, separate from
            // FilesManager.OpenFiles, which closing a form may change.
            foreach (Form documentForm in openedDocumentList.AsReadOnly())
            {
                documentForm.Close();
            }

            openedDocumentList.Clear();

            // Logout runs before the unload worker starts.
            if (data != null)
                data.Logout();

            using (StorageOperationWorker worker = new StorageOperationWorker(DataFacade, proxy, StorageOperationWorker.StorageOperation.Unload))
            using (ProgressDialog dlg = ProgressDialog.Create(LanguageResources.GetString("UpdatingConfiguration"), string.Format(LanguageResources.CultureInformation, "{0}: {1}", LanguageResources.GetString("Unload"), proxy.Name), BackgroundChoiceButtons.Nothing, worker, true))
            {
                // Launch the worker
                dlg.Start(ServicesManager.Get<IApplicationController>().GetActiveForm());
            }

            // Selecting the proxy again after unloading raises SelectionChanged, which
            // re-evaluates the menu items.
            DataFacade.SelectedElement = proxy;
        }

        /// <summary>
        /// Returns true when the operation must not go ahead: either the proxy is null, or at least
        /// one of the storage's files is open, in which case an error message is shown. Returns
        /// false when nothing blocks the operation.
        /// </summary>
        private bool CheckOpenedFiles(StorageProxy proxy)
        {
            if (proxy == null)
                return true;

            IFileProxy []filesToClose = FilesManager.CheckOpenedFiles(DataFacade.GetSubFiles(proxy.Data));

            // The open files are only reported, not closed; the user has to close them and retry.
            if (filesToClose != null && filesToClose.Length > 0)
            {
                StudioMessageBox.Show(ServicesManager.Get<IApplicationController>().GetActiveForm(), LanguageResources.GetString("OperationCanNotBeContinuedDocumentsOpened"), LanguageResources.GetString("Error"), MessageBoxButtons.OK, MessageBoxIcon.Error);
                return true;
            }

            return false;
        }

        /// <summary>
        /// Removes the storage with the RemoveWithoutQuestion operation; used after a cancelled
        /// load, before an import and before synchronization.
        /// </summary>
        private bool RemoveStorageWithoutQuestion(StorageProxy proxy)
        {
            return RemoveStorage(proxy, StorageOperationWorker.StorageOperation.RemoveWithoutQuestion);
        }

        /// <summary>
        /// Removes the storage with the plain Remove operation, the variant used by the close
        /// command and by OnlyOneStorageCanBeOpen.
        /// </summary>
        private bool RemoveStorage(StorageProxy proxy)
        {
            return RemoveStorage(proxy, StorageOperationWorker.StorageOperation.Remove);
        }

        /// <summary>
        /// Closes the system through a StorageOperationWorker of the given kind. Returns false for
        /// a null proxy, when files of the storage are open, or when the user cancels the log-off
        /// dialog; otherwise returns true unless the worker reports cancellation.
        /// </summary>
        private bool RemoveStorage(StorageProxy proxy, StorageOperationWorker.StorageOperation operationType)
        {
            if (proxy == null)
                return false;

            // CheckOpenedFiles returns true when blocked, so true here means the removal is
            // refused.
            if (CheckOpenedFiles(proxy))
                return false;

            // Logged-on devices must be dealt with through the log-off dialog first; Cancel there
            // aborts the removal with the storage still open.
            if (DeviceConnectionManager.LogOnDeviceList.Count > 0)
            {
                if (ShowLogOffDialogCustomizedForNodeRemoval(DeviceConnectionManager.LogOnDeviceList) == DialogResult.Cancel)
                    return false;
            }

            // Devices in file-transfer mode may ask for a restart before their system is closed.
            CheckPx30DevicesInFileTransferMode(proxy);

            bool operationPerformed = true;

            using (StorageOperationWorker worker = new StorageOperationWorker(DataFacade, proxy, operationType))
            using (ProgressDialog dlg = ProgressDialog.Create(LanguageResources.GetString("Warning"),
                                string.Format(LanguageResources.CultureInformation, "{0}: {1}", LanguageResources.GetString("Remove"), proxy.Name), BackgroundChoiceButtons.Nothing,
                                                                worker, true))
            {
                // Launch the worker
                dlg.Start(ServicesManager.Get<IApplicationController>().GetActiveForm());

                // Only cancellation counts as failure here; a worker that ran with errors still
                // reports the removal as performed and clears the logged-on list.
                operationPerformed = !worker.Canceled;

                if (operationPerformed)
                    DeviceConnectionManager.LogOnDeviceList.Clear();
            }

            return operationPerformed;
        }

        /// <summary>
        /// Walks every DataDevice under the storage. For devices that allow file-transfer-mode
        /// operations and whose default connection proxy has a pending AskForRestart flag, asks
        /// whether to restart the device, then clears the flag.
        /// </summary>
        private void CheckPx30DevicesInFileTransferMode(StorageProxy proxy)
        {
            foreach (DataDevice dataDevice in proxy.Data.GetAllChildrenByType<DataDevice>())
            {


                // Devices without file-transfer-mode support are not inspected further, so no
                // connection proxy is looked up for them.
                if (dataDevice.AllowFileTransferModeOperations)
                {
                    IConnectionProxy connProxy = Data.Facade.Toolbox.GetDefaultConnectionProxy(dataDevice.DefaultPort, DataFacade);

                    if (connProxy != null && connProxy.ExtPlatformConnProxyCommonTasks != null)
                    {
                        // The question is asked only while the flag is set, and the flag is
                        // cleared whatever the answer, so the user is asked once per pending flag.
                        if (connProxy.ExtPlatformConnProxyCommonTasks.AskForRestart)
                        {
                            if (StudioMessageBox.Show(
                               string.Format(
                               LanguageResources.GetString("FileTransferConnectionOnCloseQuestion"), dataDevice.Name),
                               LanguageResources.GetString("Px30ExtendedPlatform"),
                               MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.Yes)                               
                            {
                                RestartDevice(dataDevice);
                            }

                            // Reset even after No, so a later close of the same system does not
                            // ask again until the flag is set once more.
                            connProxy.ExtPlatformConnProxyCommonTasks.AskForRestart = false;

                        }
                    }  
                }

            }
        }

        /// <summary>
        /// Restarts a device through an ExtPlatformRestartDeviceWorker over the connection proxy of
        /// its port's default connection. Returns silently for a null device or an unproxied
        /// connection, and shows an error when no port or no connection is configured.
        /// </summary>
        private void RestartDevice(DataDevice device)
        {
            if (device == null)
                return;

            _ = DataFacade.Proxies[device];
            // The port is taken from the currently selected element when that element is a port,
            // otherwise from the device's default port.
            DataDevicePort dataPort = DataFacade.SelectedElement.Data as DataDevicePort;


            if (dataPort == null)
                dataPort = device.DefaultPort;

            // No port at all means the device has no interface configured; the user is told and
            // nothing is restarted.
            if (dataPort == null)
            {
                StudioMessageBox.Show(ServicesManager.Get<IApplicationController>().GetActiveForm(), LanguageResources.GetString("PleaseConfigureAtLeastOneDeviceInterface"), LanguageResources.GetString("Error"), MessageBoxButtons.OK, MessageBoxIcon.Error);
                return;
            }

            // Retrieve linked connection
            DataConnection dataConnection = dataPort.DefaultConnection;
            // A port without a default connection cannot be reached, so the user is asked to
            // define one.
            if (dataConnection == null)
            {
                StudioMessageBox.Show(ServicesManager.Get<IApplicationController>().GetActiveForm(), LanguageResources.GetString("PleaseDefineConnection"), LanguageResources.GetString("Error"), MessageBoxButtons.OK, MessageBoxIcon.Error);
                return;
            }

            // Only a connection that already has a proxy in the data facade can be restarted;
            // otherwise the method ends without a message.
            if (!DataFacade.Proxies.Contains(dataConnection))
                return;

            var tcpIpClientProxy = (IConnectionProxy)DataFacade.Proxies[dataConnection];
            if (tcpIpClientProxy == null)
                return;

            // The progress dialog is started without a parent form, unlike most other dialogs in
            // this class.
            using (ExtPlatformRestartDeviceWorker worker = new ExtPlatformRestartDeviceWorker(tcpIpClientProxy, this.DataFacade))
            using (ProgressDialog dlg = ProgressDialog.Create(LanguageResources.GetString("RestartDevice"), LanguageResources.GetString("DeviceRestartInProgress"), worker, true))
            {
                dlg.Start();
            }
        }

        /// <summary>
        /// Deletes the storage through a Delete worker after the same checks as RemoveStorage: no
        /// open files, logged-on devices handled, file-transfer devices asked about restart. On a
        /// clean run its path is also dropped from the MRU list.
        /// </summary>
        private void DeleteStorage(StorageProxy proxy)
        {
            if (proxy == null)
                return;

            // Same open-file test as CheckOpenedFiles, written inline, with the same error
            // message.
            IFileProxy[] filesToClose = FilesManager.CheckOpenedFiles(DataFacade.GetSubFiles(proxy.Data));

            if (filesToClose != null && filesToClose.Length > 0)
            {
                StudioMessageBox.Show(ServicesManager.Get<IApplicationController>().GetActiveForm(), LanguageResources.GetString("OperationCanNotBeContinuedDocumentsOpened"), LanguageResources.GetString("Error"), MessageBoxButtons.OK, MessageBoxIcon.Error);
                return;
            }

            if (DeviceConnectionManager.LogOnDeviceList.Count > 0)
            {
                if (ShowLogOffDialogCustomizedForNodeRemoval(DeviceConnectionManager.LogOnDeviceList) == DialogResult.Cancel)
                    return;
            }

            CheckPx30DevicesInFileTransferMode(proxy);


            // The path is read before the worker runs so it is still available for the MRU removal
            // after the storage is gone.
            string storagePath = proxy.TypedData.Path;

            using (StorageOperationWorker worker = new StorageOperationWorker(DataFacade, proxy, StorageOperationWorker.StorageOperation.Delete))
            using (ProgressDialog dlg = ProgressDialog.Create(LanguageResources.GetString("Warning"),
                                string.Format(LanguageResources.CultureInformation, "{0}: {1}", LanguageResources.GetString("Remove"), proxy.Name),
                                                                BackgroundChoiceButtons.Nothing, worker, true))
            {
                // Launch the worker
                dlg.Start(ServicesManager.Get<IApplicationController>().GetActiveForm());

                // As in RemoveStorage, any run that was not cancelled clears the logged-on device
                // list.
                if (!worker.Canceled)
                    DeviceConnectionManager.LogOnDeviceList.Clear();
                

                // The MRU entry is removed only when the worker neither was cancelled nor reported
                // errors, so a failed delete keeps the system listed.
                if (!worker.Canceled && !worker.HasErrors)
                    MRUSystems.Instance.Remove(storagePath);
            }
        }

        /// <summary>
        /// Deletes a system by path. If the path is the open system, it goes through DeleteStorage;
        /// otherwise, after a Yes to the confirmation, the file and its data folder go to the
        /// recycle bin and the path leaves the MRU list. Exceptions are caught and dropped.
        /// </summary>
        public void DeleteSystem(string path)
        {
            try
            {
                string openSystemPath = string.Empty;

                var storage = GetCurrentStorageProxy();
                if (storage != null && storage.TypedData != null)
                    openSystemPath = storage.TypedData.Path;

                // With no open system the comparison is against an empty string, so any real path
                // takes the closed-system branch; the match ignores case, so "C:\A.abc" equals
                // "c:\a.ABC".
                if (path.Equals(openSystemPath, StringComparison.InvariantCultureIgnoreCase))
                {
                    DeleteStorage(storage);
                }
                else
                {
                    // The confirmation names the system by its file name without extension.
                    string systemName = string.Format(LanguageResources.GetString("SystemWillBeDeleted"), Path.GetFileNameWithoutExtension(path));
                    var confirm = StudioMessageBox.Show(ServicesManager.Get<IApplicationController>().GetActiveForm(),
                        string.Format("{0}. {1}", systemName, LanguageResources.GetString("AreYouSureYouWantToContinue")),
                        LanguageResources.GetString("Warning"), MessageBoxButtons.YesNo, MessageBoxIcon.Warning);
                    if (confirm == DialogResult.Yes)
                    {
                        // deletePermanently is false here, so the files can be recovered from the
                        // recycle bin.
                        this.DeleteStorageFromDisk(path, false);
                        MRUSystems.Instance.Remove(path);   
                    }
                }

            }
            catch (Exception)
            {
            }
        }

        /// <summary>
        /// Opens a system file as the single open storage: checks the extension, re-enters on the
        /// UI thread if needed, handles a missing file, removes the current system, attaches the
        /// file through an Attach worker, then loads it with a cancelable progress dialog and
        /// refreshes both menus.
        /// </summary>
        public void OpenSystem(string path)
        {
            if (string.IsNullOrEmpty(path))
                return;

            string[] validExtension = { Studio.Settings.Properties.Settings.Default.OldFileExtenstionSystem, Studio.Settings.Properties.Settings.Default.FileExtenstionSystem };
            // A wrong extension shows an error from CheckPathExtension and stops here, before any
            // thread hop.
            if (!CheckPathExtension(path, validExtension))
                return;

            // Re-invokes itself on the UI thread with the same path; Invoke waits for the
            // UI-thread call to finish.
            if (ServicesManager.Get<IApplicationController>().GetActiveForm().InvokeRequired)
            {
                var args = new object[] { path };
                ServicesManager.Get<IApplicationController>().GetActiveForm().Invoke(new Action<string>(OpenSystem), args);
                return;
            }

            // For a missing file the user may drop it from the MRU list; the default button is the
            // second one, No, so pressing Enter keeps the entry.
            if (!File.Exists(path))
            {
                string caption = LanguageResources.GetString("Warning");
                var message = string.Format(LanguageResources.CultureInformation, LanguageResources.GetString("SystemNotFoundRemoveFromMRU"), path);
                var dialogResult = StudioMessageBox.Show(ServicesManager.Get<IApplicationController>().GetActiveForm(), message, caption, MessageBoxButtons.YesNo, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button2);

                if (dialogResult == DialogResult.Yes)
                    MRUSystems.Instance.Remove(path);

                return;
            }

            // NOTE: studio splash
            if (DataFacade.MainContainer.Container.Elements.Count > 0 && ServicesManager.Get<IApplicationController>().IsStartPageActive)
            {
                // Leaves the start page only when a system is already open; opening from the start
                // page with nothing open keeps it until LoadStorage swaps.
                ServicesManager.Get<IApplicationController>().SwapMainForm();
            }

            // Stops when the same path is already open or when removing the current system was
            // refused or cancelled.
            if (!OnlyOneStorageCanBeOpen(path))
                return;

            string  name = Path.GetFileNameWithoutExtension(path);

            // The storage name is the file name without extension and the description is empty;
            // the other string argument is passed as it stands.
            using (StorageOperationWorker worker = new StorageOperationWorker(DataFacade, name, string.Empty, path, "*_*_*", StorageOperationWorker.StorageOperation.Attach))
            using (ProgressDialog dlg = ProgressDialog.Create(LanguageResources.GetString("UpdatingConfiguration"),
                                string.Format(LanguageResources.CultureInformation, "{0}: {1}", LanguageResources.GetString("OpenSystem"), name), BackgroundChoiceButtons.Nothing, worker, true))
            {

                dlg.Start();

                // Loading is attempted only when the worker produced a storage that the data
                // facade has a proxy for.
                if (worker.Storage != null)
                {
                    if (DataFacade.Proxies.Contains(worker.Storage))
                    {
                        // The load is cancelable; cancelling it removes the just-attached storage
                        // without a prompt, as LoadStorage does.
                        LoadStorage(DataFacade.Proxies[worker.Storage] as StorageProxy, true);

                        OnSelectionChange();
                        OnSelectionChangeStartPage();
                    }
                }
            }
        }

        /// <summary>
        /// Enforces one open system at a time. Returns true when nothing is open; returns false
        /// when the open system has the same path, ignoring case; otherwise removes the open system
        /// with the plain Remove operation and returns whether that removal happened.
        /// </summary>
        private bool OnlyOneStorageCanBeOpen(string newStoragePath)
        {
            if (DataFacade.MainContainer.Container.Elements.Count > 0)
            {
                // The assignment also makes the current storage the selected element as a side
                // effect, before the path comparison.
                StorageProxy oldStorageProxy = (StorageProxy)(DataFacade.SelectedElement = DataFacade.Proxies[DataFacade.MainContainer.Container.Elements[0]] as StorageProxy);

                // Reopening the path that is already open is treated as a no-op, so callers such
                // as OnSynchronizeSystem's cleanup leave that system untouched.
                if (oldStorageProxy != null && oldStorageProxy.TypedData.Path.Equals(newStoragePath, StringComparison.InvariantCultureIgnoreCase))
                    return false; // we don't need open the same system twice

                // The removal runs the open-file, log-off and file-transfer checks, so the user
                // can still stop the switch at this point.
                return this.RemoveStorage(oldStorageProxy);
            }
            return true;
        }




        /// <summary>
        /// Changes language
        /// </summary>
        private void ChangeLanguage()
        {
            try
            {
                // Main-page texts are set first; an exception there skips the start-page texts,
                // since both calls share one catch that drops the exception.
                ChangeMainPageLanguage();
                ChangeStartPageLanguage();
            }
            catch (Exception)
            {

            }
        }

        /// <summary>
        /// Sets the main-page item texts from the language resources; most get an ellipsis because
        /// they open a dialog.
        /// </summary>
        private void ChangeMainPageLanguage()
        {
            mNewSystemTSMI.Text = String.Format(LanguageResources.CultureInformation, "{0}...", Melrovex.Globalization.LanguageResources.GetString("NewSystem"));
            mOpenSystemTSMI.Text = String.Format(LanguageResources.CultureInformation, "{0}...", Melrovex.Globalization.LanguageResources.GetString("OpenSystem"));
            mDeleteSystemTSMI.Text = Melrovex.Globalization.LanguageResources.GetString("DeleteSystem");
            mCloseSystemTSMI.Text = Melrovex.Globalization.LanguageResources.GetString("CloseSystem");
            mExportSystemTSMI.Text = String.Format(LanguageResources.CultureInformation, "{0}...", Melrovex.Globalization.LanguageResources.GetString("ExportSystem"));
            mExportDevicesListTSMI.Text = String.Format(LanguageResources.CultureInformation, "{0}...", Melrovex.Globalization.LanguageResources.GetString("ExportDevicesList"));
            mCompactSystemTSMI.Text = String.Format(LanguageResources.CultureInformation, "{0}...", Melrovex.Globalization.LanguageResources.GetString("CompactSystem"));
            mSynchronizeSystemTSMI.Text = String.Format(LanguageResources.CultureInformation, "{0}...", Melrovex.Globalization.LanguageResources.GetString("SynchronizeSystem"));
            // Built by concatenation rather than String.Format, producing the same "text..." form
            // as the other entries.
            mConvertSettingsFiles.Text = Melrovex.Globalization.LanguageResources.GetString("ConvertSettingsFiles") + "...";
            mExportDataModelsTSMI.Text = String.Format(LanguageResources.CultureInformation, "{0}...", Melrovex.Globalization.LanguageResources.GetString("ExportDataModels"));
            mUpdateDataModelsTSMI.Text = String.Format(LanguageResources.CultureInformation, "{0}...", Melrovex.Globalization.LanguageResources.GetString("UpdateDataModels"));
            mImportSystemElementsTSMI.Text = String.Format(LanguageResources.CultureInformation, "{0}...", Melrovex.Globalization.LanguageResources.GetString("ImportSystemElements"));
            mImportDataModelsTSMI.Text = String.Format(LanguageResources.CultureInformation, "{0}...", Melrovex.Globalization.LanguageResources.GetString("ImportDataModels"));
            mImportSclFileTSMI.Text = String.Format(LanguageResources.CultureInformation, "{0}...", Melrovex.Globalization.LanguageResources.GetString("ImportSCL"));
            mMRUSystemsTSMI.Text = Melrovex.Globalization.LanguageResources.GetString("RecentSystems");
        }

        /// <summary>
        /// Start-page twin of ChangeMainPageLanguage with the same resource keys.
        /// </summary>
        private void ChangeStartPageLanguage()
        {
            mSPNewSystemTSMI.Text = String.Format(LanguageResources.CultureInformation, "{0}...", Melrovex.Globalization.LanguageResources.GetString("NewSystem"));
            mSPOpenSystemTSMI.Text = String.Format(LanguageResources.CultureInformation, "{0}...", Melrovex.Globalization.LanguageResources.GetString("OpenSystem"));
            mSPDeleteSystemTSMI.Text = Melrovex.Globalization.LanguageResources.GetString("DeleteSystem");
            mSPCloseSystemTSMI.Text = Melrovex.Globalization.LanguageResources.GetString("CloseSystem");
            mSPExportSystemTSMI.Text = String.Format(LanguageResources.CultureInformation, "{0}...", Melrovex.Globalization.LanguageResources.GetString("ExportSystem"));
            mSPExportDevicesListTSMI.Text = String.Format(LanguageResources.CultureInformation, "{0}...", Melrovex.Globalization.LanguageResources.GetString("ExportDevicesList"));
            mSPCompactSystemTSMI.Text = String.Format(LanguageResources.CultureInformation, "{0}...", Melrovex.Globalization.LanguageResources.GetString("CompactSystem"));
            mSPSynchronizeSystemTSMI.Text = String.Format(LanguageResources.CultureInformation, "{0}...", Melrovex.Globalization.LanguageResources.GetString("SynchronizeSystem"));
            mSPExportDataModelsTSMI.Text = String.Format(LanguageResources.CultureInformation, "{0}...", Melrovex.Globalization.LanguageResources.GetString("ExportDataModels"));
            mSPUpdateDataModelsTSMI.Text = String.Format(LanguageResources.CultureInformation, "{0}...", Melrovex.Globalization.LanguageResources.GetString("UpdateDataModels"));
            mSPImportSystemElementsTSMI.Text = String.Format(LanguageResources.CultureInformation, "{0}...", Melrovex.Globalization.LanguageResources.GetString("ImportSystemElements"));
            mSPImportDataModelsTSMI.Text = String.Format(LanguageResources.CultureInformation, "{0}...", Melrovex.Globalization.LanguageResources.GetString("ImportDataModels"));
            mSPImportSclFileTSMI.Text = String.Format(LanguageResources.CultureInformation, "{0}...", Melrovex.Globalization.LanguageResources.GetString("ImportSCL"));
            mSPMRUSystemsTSMI.Text = Melrovex.Globalization.LanguageResources.GetString("RecentSystems");
        }

        /// <summary>
        /// Case-insensitive ordinal membership test of a bare extension against a list; "ABC"
        /// matches "abc". Both callers pass the old and the current extension settings.
        /// </summary>
        private bool CheckExtension(string extension, string[] extensions)
        {
            return Array.Exists(extensions, ext => string.Equals(extension, ext, StringComparison.OrdinalIgnoreCase));
        }

        /// <summary>
        /// Takes the last dot-separated piece of the path's extension and checks it against the
        /// list, showing a wrong-format error and returning false when it does not match.
        /// </summary>
        private bool CheckPathExtension(string path, string[] extensions)
        {
            string extension = Path.GetExtension(path);
            // Path.GetExtension gives ".abc", which splits into "" and "abc"; the last piece is
            // used. A path with no extension gives "", which matches no setting and ends in the
            // error message.
            string[] extensionSplitted = extension.Split(".".ToCharArray());

            extension = extensionSplitted[extensionSplitted.Length - 1];

            if (CheckExtension(extension, extensions))
                return true;

            string operationFailMsg = string.Format("{0}.{1}{2}.", LanguageResources.GetString("OperationFail"), Environment.NewLine, LanguageResources.GetString("YouHaveSelectedWrongFileFormat"));
            StudioMessageBox.Show(ServicesManager.Get<IApplicationController>().GetActiveForm(), operationFailMsg, LanguageResources.GetString("Error"), MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button2);
            return false;
        }

        /// <summary>
        /// Two-argument overload used for command-line and startup archives; it passes a null
        /// destination element.
        /// </summary>
        private void ImportSystemToLocation(string pathToArchive, SystemStructureLevelEnum level)
        {
            ImportSystemToLocation(pathToArchive, null, SystemStructureLevelEnum.System);
        }

        /// <summary>
        /// Imports elements from a system archive into the open system, or into a new system when
        /// none is open. The current system is closed first, the archive is extracted to a
        /// temporary folder and loaded as a selectable model, the user picks elements and a target,
        /// an import worker writes them, and the finally block reopens or deletes the target and
        /// removes the temporary folder.
        /// </summary>
        private void ImportSystemToLocation(string pathToArchive, TLVElement dstElement, SystemStructureLevelEnum level)
        {
            if (string.IsNullOrEmpty(pathToArchive))
                return;

            string[] validExtension = { Studio.Settings.Properties.Settings.Default.OldFileExtenstionSystemArchive, Studio.Settings.Properties.Settings.Default.FileExtenstionSystemArchive };
            // Shows a wrong-format error and stops when the extension is neither archive setting.
            if (!CheckPathExtension(pathToArchive, validExtension))
                return;

            // Re-enters on the UI thread through the ImportSystemCallback delegate with all three
            // arguments.
            if (ServicesManager.Get<IApplicationController>().GetActiveForm().InvokeRequired)
            {
                ServicesManager.Get<IApplicationController>().GetActiveForm().Invoke(new ImportSystemCallback(ImportSystemToLocation), new object[] { pathToArchive, dstElement, level });
                return;
            }

            // A second extension test with case-sensitive EndsWith on the dotted extension; a
            // mismatch shows the archive-only message naming the current archive extension.
            if (!Path.GetExtension(pathToArchive).EndsWith(Studio.Settings.Properties.Settings.Default.FileExtenstionSystemArchive)
                && !Path.GetExtension(pathToArchive).EndsWith(Studio.Settings.Properties.Settings.Default.OldFileExtenstionSystemArchive))
            {
                StudioMessageBox.Show(ServicesManager.Get<IApplicationController>().GetActiveForm(), string.Format(Melrovex.Globalization.LanguageResources.GetString("OnlyArchiveFilesCanBeImported"), Studio.Settings.Properties.Settings.Default.FileExtenstionSystemArchive), Melrovex.Globalization.LanguageResources.GetString("Error"), MessageBoxButtons.OK, MessageBoxIcon.Error);
                return;
            }

            // The general view module supplies the node helpers the archive loader needs; without
            // it the import ends silently.
            if (!ViewModulesCollection.Instance.Contains("Studio.View.Module.General.ViewModule"))
                return;

            General.ViewModule generalViewModule = ViewModulesCollection.Instance["Studio.View.Module.General.ViewModule"] as General.ViewModule;

            if (generalViewModule == null)
                return;

            // A fresh random folder name under the temp directory; the folder itself is not
            // created here and is deleted in the finally block if it exists.
            string extractedSystemPath = System.IO.Path.Combine(System.IO.Path.GetTempPath(), System.IO.Path.GetRandomFileName());
            string systemPath = string.Empty;
            bool storageExists = false;
            bool importSucceeded = false;
            bool hierarchyIgnored = false;
            bool newEmptySystemWillBeCreated = false;

            string dstElementDisplayedPath = String.Empty;
            string dstElementPath = String.Empty;

            // The selector is given the destination element's data type when a destination was
            // passed, so the loader can match elements to that target.
            ImportNodeSelector importNodeSelector = new ImportNodeSelector();

            if (dstElement != null)
            {
                dstElementDisplayedPath = dstElement.FullPathText;
                dstElementPath = dstElement.Data.Data.FullName;
                importNodeSelector.DestinationElementType = dstElement.Data;
            }

            StorageProxy storage = GetCurrentStorageProxy();

            // With an open system, the import target is that system's file; it must have typed
            // data and a path, and it is closed without a prompt before anything is extracted.
            // These early returns happen before the studio is locked.
            if (storage != null) // there is an existing system
            {

                if (storage.TypedData == null)
                    return;

                systemPath = storage.TypedData.Path;

                if (string.IsNullOrEmpty(systemPath))
                    return;

                // storageExists records that a system was open and closed, so the finally block
                // knows to reopen it when the import does not succeed.
                storageExists = RemoveStorageWithoutQuestion(storage);

                if (!storageExists)
                    return;
            }
            else
                newEmptySystemWillBeCreated = true;

            try
            {
                // From here the finally block always runs UnlockStudio, whichever path leaves the
                // try.
                CommandManager.GetCommand("LockStudioSimple").Execute();

                SelectableTLVModel selectableTLVModel = null;

                // Extracts and loads the archive at the requested structure level under a
                // cancelable progress dialog, with the filter for importable elements; a failed or
                // cancelled load returns and the finally block reopens the closed system.
                using (LoadSelectableSystemWorker loadSystemwork = new LoadSelectableSystemWorker(pathToArchive, extractedSystemPath, level, generalViewModule.NodeHelpers, DataFacade.Drivers, importNodeSelector))
                {
                    loadSystemwork.Filter = SelectableTLVModel.SelectableTLVModelFilter.ImportSystemElements;
                    using (ProgressDialog progressDialog = ProgressDialog.Create(Melrovex.Globalization.LanguageResources.GetString("LoadSystem"),
                                                                                string.Format(LanguageResources.CultureInformation, "{0}: {1}", LanguageResources.GetString("LoadSystem"), Path.GetFileNameWithoutExtension(pathToArchive)),
                                                                                BackgroundChoiceButtons.Cancel, loadSystemwork, true, false, false, false))
                    {
                        progressDialog.Start(ServicesManager.Get<IApplicationController>().GetActiveForm());
                    }

                    if (loadSystemwork.Succeeded == false)
                        return;

                    selectableTLVModel = loadSystemwork.Model;
                }

                // The dialog receives the target system path, which is empty when no system was
                // open, plus the destination element's displayed and full paths.
                using (ImportSystemElementsDialog importSystemElementsDialog = new ImportSystemElementsDialog(selectableTLVModel, systemPath, dstElementDisplayedPath, dstElementPath))
                {
                    if (importSystemElementsDialog.ShowDialog() == DialogResult.OK)
                    {
                        // With no system open, the dialog's chosen storage path becomes the target
                        // of a new system; IgnoreHierarchy is read in both cases.
                        if (newEmptySystemWillBeCreated)
                            systemPath = importSystemElementsDialog.DstStoragePath;

                        hierarchyIgnored = importSystemElementsDialog.IgnoreHierarchy;
                    }
                    else
                    {
                        return;
                    }
                }

                // Writes the chosen elements into the target system under the destination path;
                // only the worker's Succeeded flag decides what the finally block does.
                using (ImportSystemElementsWorker importSystemElementsWorker = new ImportSystemElementsWorker(selectableTLVModel, dstElementPath, systemPath, hierarchyIgnored))
                {
                    using (ProgressDialog progressDialog = ProgressDialog.Create(LanguageResources.GetString("Import"),
                                                                                    string.Format(LanguageResources.CultureInformation, "{0}: {1}", LanguageResources.GetString("Importing"), systemPath),
                                                                                    BackgroundChoiceButtons.Cancel, importSystemElementsWorker, true, false, false, false))
                    {
                        progressDialog.Start(ServicesManager.Get<IApplicationController>().GetActiveForm());
                    }

                    importSucceeded = importSystemElementsWorker.Succeeded;


                }
            }
            catch (Exception)
            {
            }
            finally
            {
                // The temporary extraction folder is deleted recursively whether or not the import
                // succeeded.
                if (!string.IsNullOrEmpty(extractedSystemPath) && Directory.Exists(extractedSystemPath))
                    Directory.Delete(extractedSystemPath, true);

                if (!string.IsNullOrEmpty(systemPath))
                {
                    // Worked cases: an existing system "C:\S.abc" is reopened after success and
                    // after failure; a new system is opened after success, and after failure its
                    // file, if created, is deleted permanently and the path cleared. With no
                    // target path nothing is opened.
                    if (!importSucceeded)
                    {
                        // The existing system was closed before the import, so it is reopened here
                        // even when the user cancelled the dialog.
                        if (storageExists && !newEmptySystemWillBeCreated)
                            OpenSystem(systemPath);

                        // A new system that was created but not filled is deleted along with its
                        // data folder rather than left on disk.
                        if (newEmptySystemWillBeCreated && File.Exists(systemPath))
                        {
                            DeleteStorageFromDisk(systemPath);
                            systemPath = string.Empty;
                        }
                    }
                    else
                        OpenSystem(systemPath);
                }
                // Unlocking happens last, after any reopen, so the studio stays locked while the
                // system is opened again.
                CommandManager.GetCommand("UnlockStudio").Execute();
            }
        }

        /// <summary>
        /// Deletes a storage file and its extracted data folder, which sits next to the file under
        /// the name StorageUtils derives from the file path. With deletePermanently true both are
        /// removed outright; with false both go to the recycle bin.
        /// </summary>
        private void DeleteStorageFromDisk(string pathToStorageFile, bool deletePermanently = true)
        {
            string dir = Path.GetDirectoryName(pathToStorageFile);
            string extractedDataFolderName = Studio.Data.Facade.StorageManager.StorageUtils.GetStorageDataFolderName(pathToStorageFile);

            string pathToExtractedDataFolder = Path.Combine(dir, extractedDataFolderName);

            // The data folder is removed only when it exists, while the storage file itself is
            // deleted unconditionally.
            if (deletePermanently)
            {
                if (Directory.Exists(pathToExtractedDataFolder))
                    Directory.Delete(pathToExtractedDataFolder, true);

                File.Delete(pathToStorageFile);
            }
            else
            {
                // Recycle-bin variant used by DeleteSystem, so a deleted closed system can be
                // restored by the user.
                if (Directory.Exists(pathToExtractedDataFolder))
                    FileHelper.MoveToRecycleBin(pathToExtractedDataFolder, true);

                FileHelper.MoveToRecycleBin(pathToStorageFile, true);
            }
        }

        /// <summary>
        /// Exports chosen elements of the open system to a new archive. Returns true only when the
        /// export worker succeeds; returns false for a null storage, declined document closing, a
        /// missing general view module, a failed load or a cancelled dialog.
        /// </summary>
        private bool ExportSystem(StorageProxy storage, bool reopenSystem = true)
        {
            if (storage == null)
                return false;

            string destinationPath = string.Empty;
            ExportNodeSelector nodeSelector = new ExportNodeSelector();

            try
            {
                // Every document must be closed first; this return, like the others inside the
                // try, still runs the UnlockStudio call in finally.
                if (!CloseAllOpenedDocuments()) return false;

                CommandManager.GetCommand("LockStudioSimple").Execute();

                if (!ViewModulesCollection.Instance.Contains("Studio.View.Module.General.ViewModule"))
                    return false;

                General.ViewModule generalViewModule = ViewModulesCollection.Instance["Studio.View.Module.General.ViewModule"] as General.ViewModule;

                if (generalViewModule == null)
                    return false;

                SelectableTLVModel selectableTLVModel = null;

                // Loads the open storage at system level into a selectable model with the export
                // filter, under a cancelable progress dialog.
                using (LoadSelectableSystemWorker loadSystemwork = new LoadSelectableSystemWorker(storage, SystemStructureLevelEnum.System, generalViewModule.NodeHelpers, nodeSelector))
                {
                    loadSystemwork.Filter = SelectableTLVModel.SelectableTLVModelFilter.ExportSystemElements;
                    using (ProgressDialog progressDialog = ProgressDialog.Create(Melrovex.Globalization.LanguageResources.GetString("LoadSystem"),
                                                                                string.Format(LanguageResources.CultureInformation, "{0}: {1}", LanguageResources.GetString("LoadSystem"), Path.GetFileNameWithoutExtension(storage.Path)),
                                                                                BackgroundChoiceButtons.Cancel, loadSystemwork, true, false, false, false))
                    {
                        progressDialog.Start(ServicesManager.Get<IApplicationController>().GetActiveForm());
                    }

                    if (loadSystemwork.Succeeded == false)
                        return false;

                    selectableTLVModel = loadSystemwork.Model;
                }

                // The destination path comes only from the export dialog; cancelling it ends the
                // export.
                using (ExportSystemElementsDialog exportSystemElementsDialog = new ExportSystemElementsDialog(selectableTLVModel))
                {
                    if (exportSystemElementsDialog.ShowDialog(ServicesManager.Get<IApplicationController>().GetActiveForm()) == DialogResult.OK)
                        destinationPath = exportSystemElementsDialog.DstStoragePath;
                    else
                        return false;
                }

                using (ExportSystemElementsWorker exportSystemElementsWorker = new ExportSystemElementsWorker(selectableTLVModel, destinationPath)) 
                using (ProgressDialog progressDialog = ProgressDialog.Create(LanguageResources.GetString("Export"),
                                                                            string.Format(LanguageResources.CultureInformation, "{0}: {1}", LanguageResources.GetString("Export"), destinationPath),
                                                                            BackgroundChoiceButtons.Cancel, exportSystemElementsWorker, true, false, false, false))
                {
                    progressDialog.Start(ServicesManager.Get<IApplicationController>().GetActiveForm());

                    // A worker that fails or is cancelled falls through to the final return false.
                    if (exportSystemElementsWorker.Succeeded)
                        return true;
                }
            }
            finally
            {
                // Runs on every exit from the try, including the early returns.
                CommandManager.GetCommand("UnlockStudio").Execute();
            }

            return false;
        }

        /// <summary>
        /// Returns the proxy of the first element in the main container, or null when the container
        /// is empty, the element has no proxy, or the proxy is not a StorageProxy. Only index 0 is
        /// read, which matches OnlyOneStorageCanBeOpen keeping at most one system open.
        /// </summary>
        public StorageProxy GetCurrentStorageProxy()
        {
            if (DataFacade.MainContainer.Container.Elements.Count > 0)
            {
                var container = DataFacade.MainContainer.Container.Elements[0];
                if (DataFacade.Proxies.Contains(container))
                    return DataFacade.Proxies[container] as StorageProxy;
            }

            return null;
        }

        /// <summary>
        /// Loads the current storage without a Cancel button, and does nothing when none is open or
        /// it is already loaded.
        /// </summary>
        [CommandHandler("NodeLoadStorage")]
        public void OnLoadStorage(object sender, EventArgs e)
        {
            StorageProxy storageProxy = GetCurrentStorageProxy();

            if (storageProxy == null)
                return;

            if (!storageProxy.TypedData.IsLoaded)
                LoadStorage(storageProxy);
        }

        /// <summary>
        /// Unloads the current storage after dropping copy and cut clipboard entries from the data
        /// facade's context elements.
        /// </summary>
        [CommandHandler("NodeUnloadStorage")]
        public void OnUnloadStorage(object sender, EventArgs e)
        {
            StorageProxy storageProxy = GetCurrentStorageProxy();

            if (storageProxy == null)
                return;

            // close orphan context element
            // i.e. context elements that will not serialized by the store mechanism
            DataFacade.ContextElements.Remove<ToCopyContextElement>();
            DataFacade.ContextElements.Remove<ToCutContextElement>();

            // The clipboard entries are removed before this check, so they are cleared even when
            // the storage is already unloaded.
            if (storageProxy.TypedData.IsLoaded)
                UnloadStorage(storageProxy);
        }

        /// <summary>
        /// Closes the current system through RemoveStorage, with all its checks and prompts.
        /// </summary>
        [CommandHandler("NodeRemoveStorage")]
        public void OnStorageRemove(object sender, EventArgs e)
        {
            StorageProxy storageProxy = GetCurrentStorageProxy();

            if (storageProxy == null)
                return;

            RemoveStorage(storageProxy);
        }

        /// <summary>
        /// Deletes the current system through DeleteStorage.
        /// </summary>
        [CommandHandler("NodeDeleteStorage")]
        public void OnStorageDelete(object sender, EventArgs e)
        {
            StorageProxy storageProxy = GetCurrentStorageProxy();

            if (storageProxy == null)
                return;

            DeleteStorage(storageProxy);
        }

        /// <summary>
        /// Creates a new system. The dialog is seeded with a default name and a file path in the
        /// default directory; after OK, any open system is removed, a New worker creates the
        /// storage, and it is loaded if the dialog asked for that.
        /// </summary>
        [CommandHandler("NodeNewStorage")]
        public void OnStorageCreate(object sender, EventArgs e)
        {
            string defaultSystemName = LanguageResources.GetString("NewSystem");
            // Builds a proposed file path from the default directory, the localized default name
            // and the current system extension.
            string path = Data.Library.FileUtilities.GetFileName(Utils.FileUtils.GetDefaultDirectory(), defaultSystemName, Studio.Settings.Properties.Settings.Default.FileExtenstionSystem);

            using (StorageMaintainDialog dlg = new StorageMaintainDialog(defaultSystemName, defaultSystemName, defaultSystemName, string.Empty, path, false))
            {
                if (dlg.ShowDialog(ServicesManager.Get<IApplicationController>().GetActiveForm()) != DialogResult.OK)
                    return;

                // NOTE: studio splash
                if (DataFacade.MainContainer.Container.Elements.Count > 0 && ServicesManager.Get<IApplicationController>().IsStartPageActive)
                {
                    ServicesManager.Get<IApplicationController>().SwapMainForm();
                }

                // Creation is skipped when the open system has the same path or the user declined
                // to close it.
                if (OnlyOneStorageCanBeOpen(dlg.StoragePath))
                {
                    using (StorageOperationWorker worker = new StorageOperationWorker(DataFacade, dlg.StorageName, dlg.StorageDescription, dlg.StoragePath, dlg.StoragePassword, StorageOperationWorker.StorageOperation.New))
                    using (ProgressDialog progressDlg = ProgressDialog.Create(LanguageResources.GetString("UpdatingConfiguration"),
                                                                            string.Format(LanguageResources.CultureInformation, "{0}: {1}", LanguageResources.GetString("NewSystem"), dlg.StorageName),
                                                                            worker, true))
                    {

                        progressDlg.Start();

                        // Loading after creation is optional and uses the non-cancelable
                        // LoadStorage overload.
                        if (dlg.StorageLoadAfterOperation && worker.Storage != null)
                        {
                            if (DataFacade.Proxies.Contains(worker.Storage))
                            {
                                LoadStorage(DataFacade.Proxies[worker.Storage] as StorageProxy);
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Lets the user pick a system file and hands it to OpenSystem, which checks the extension
        /// again and replaces any open system.
        /// </summary>
        [CommandHandler("NodeAttachStorage")]
        public void OnStorageAttach(object sender, EventArgs e)
        {
            string path = string.Empty;

            using (OpenFileDialog dlg = new OpenFileDialog())
            {
                dlg.InitialDirectory = Utils.FileUtils.GetDefaultDirectory();
                dlg.RestoreDirectory = true;
                dlg.Title = LanguageResources.GetString("OpenSystem");

                // Two filter entries, current extension first and old extension second, both
                // labelled with the localized word for system.
                dlg.Filter = string.Format(LanguageResources.CultureInformation, "{0} (*.{1})|*.{1}|{0} (*.{2})|*.{2}", LanguageResources.GetString("System"), Studio.Settings.Properties.Settings.Default.FileExtenstionSystem, Studio.Settings.Properties.Settings.Default.OldFileExtenstionSystem);
                dlg.AddExtension = true;
                dlg.ValidateNames = true;
                dlg.CheckPathExists = true;
                dlg.AddExtension = true;
                dlg.DefaultExt = Studio.Settings.Properties.Settings.Default.FileExtenstionSystem;
                dlg.InitialDirectory = Utils.FileUtils.GetDefaultDirectory();
                dlg.ValidateNames = true;

                if (dlg.ShowDialog(ServicesManager.Get<IApplicationController>().GetActiveForm()) != DialogResult.OK)
                    return;

                path = dlg.FileName;
            }

            // Also reached with an empty path if the dialog was cancelled, but that case returns
            // before this line.
            OpenSystem(path);
        }

        /// <summary>
        /// Exports the current system after logging off every logged-on device.
        /// </summary>
        [CommandHandler("NodeExportSystem")]
        public void OnStorageExport(object sender, EventArgs e)
        {
            StorageProxy storage = GetCurrentStorageProxy();

            if (storage != null && DataFacade.MainContainer.Container.Elements.Count > 0)
            {
                // Devices are logged off before ExportSystem asks to close documents.
                LogOffDevices();
                ExportSystem(storage);
            }
        }

        /// <summary>
        /// Returns true when a system is open, none of its files are open, and the container is not
        /// empty; in that case it also logs off all logged-on devices as a side effect. When files
        /// are open, CheckOpenedFiles has already shown the error.
        /// </summary>
        private bool CanUseStorageProxy()
        {
            StorageProxy storageProxy = GetCurrentStorageProxy();
            bool useStorageProxy = storageProxy != null && !CheckOpenedFiles(storageProxy) && DataFacade.MainContainer.Container.Elements.Count > 0;

            if (useStorageProxy)
                LogOffDevices();
            return useStorageProxy;
        }

        /// <summary>
        /// Iterates over a copy of the logged-on list because LogOffDevice is called on the manager
        /// that owns that list.
        /// </summary>
        private void LogOffDevices()
        {
            foreach (IDeviceProxy device in DeviceConnectionManager.LogOnDeviceList.ToArray())
                DeviceConnectionManager.LogOffDevice(device);
        }

        /// <summary>
        /// Exports the open system's device list to a spreadsheet file chosen by the user; nothing
        /// happens when no system is open after the file is picked.
        /// </summary>
        [CommandHandler("NodeExportDevicesList")]
        public void OnExportDevicesList(object sender, EventArgs e)
        {
            using (SaveFileDialog dlg = new SaveFileDialog())
            {
                dlg.Title = LanguageResources.GetString("ExportToXLSMicrosoftExcelFormat");
                dlg.Filter = ExcelFilter;
                dlg.DefaultExt = "XLS";
                dlg.AddExtension = true;
                dlg.CheckPathExists = true;
                dlg.InitialDirectory = Utils.FileUtils.GetDefaultDirectory();
                dlg.ValidateNames = true;

                if (dlg.ShowDialog(ServicesManager.Get<IApplicationController>().GetActiveForm()) == DialogResult.OK)
                {
                    StorageProxy storage = GetCurrentStorageProxy();
                    if (storage == null)
                        return;

                    string path = dlg.FileName;

                    using (ExportDevicesListWorker worker = new ExportDevicesListWorker(storage, path))
                    {
                        // When the success-confirmation setting is on, false is passed to the
                        // progress dialog; when it is off, true is passed.
                        bool operationFinishedSilently = !Studio.Settings.Properties.Settings.Default.DisplayConfirmationOfSuccessfulFileOp;

                        using (ProgressDialog progressDlg = ProgressDialog.Create(LanguageResources.GetString("ExportToXLSMicrosoftExcelFormat"),
                                                                              string.Format(LanguageResources.CultureInformation, "{0}", LanguageResources.GetString("ExportDevicesList")), BackgroundChoiceButtons.Cancel, worker, operationFinishedSilently))
                        {
                            progressDlg.Start(ServicesManager.Get<IApplicationController>().GetActiveForm());
                        }
                    }
                }
            }
        }

        /// <summary>
        /// System-level import into the element selected in the explorer panel; unlike the three
        /// handlers below it does not stop when nothing is selected.
        /// </summary>
        [CommandHandler("NodeSystemImportSystemElements")]
        public void OnSystemImportSystemElements(object sender, EventArgs e)
        {
            var destinationElement = GetStudioExplorerSelectedElement();
            ImportSystem(destinationElement, SystemStructureLevelEnum.System);
        }

        [CommandHandler("NodeSystemImportSystemElementsForRoot")]
        public void OnSystemImportSystemElementsForRoot(object sender, EventArgs e)
        {
            var destinationElement = GetStudioExplorerRootElement();
            ImportSystem(destinationElement, SystemStructureLevelEnum.System);
        }

        /// <summary>
        /// Substation, voltage-level and bay imports need a selected explorer element as
        /// destination and stop without one.
        /// </summary>
        [CommandHandler("NodeSubstationImportSystemElements")]
        public void OnSubstationImportSystemElements(object sender, EventArgs e)
        {
            var destinationElement = GetStudioExplorerSelectedElement();

            if (destinationElement == null)
                return;

            ImportSystem(destinationElement, SystemStructureLevelEnum.Substation);
        }

        [CommandHandler("NodeVoltageLevelImportSystemElements")]
        public void OnVoltageLevelImportSystemElements(object sender, EventArgs e)
        {
            var destinationElement = GetStudioExplorerSelectedElement();

            if (destinationElement == null)
                return;

            ImportSystem(destinationElement, SystemStructureLevelEnum.VoltageLevel);
        }

        [CommandHandler("NodeBayImportSystemElements")]
        public void OnBayImportSystemElements(object sender, EventArgs e)
        {
            var destinationElement = GetStudioExplorerSelectedElement();

            if (destinationElement == null)
                return;

            ImportSystem(destinationElement, SystemStructureLevelEnum.Bay);
        }

        /// <summary>
        /// Asks to close all open documents, lets the user pick an archive, then runs
        /// ImportSystemToLocation with the given destination and level.
        /// </summary>
        private void ImportSystem(TLVElement dstElement, SystemStructureLevelEnum level)
        {
            if (!CloseAllOpenedDocuments())
                return;

            string pathToArchive = string.Empty;

            using (OpenFileDialog dlg = new OpenFileDialog())
            {
                dlg.Title = LanguageResources.GetString("PleaseSelectSystemArchiveToImport");
                // Two entries, the current archive extension first and the old one second.
                dlg.Filter = string.Format("{0} (*.{1})|*.{1}|{0} (*.{2})|*.{2}", LanguageResources.GetString("SystemArchive"), Studio.Settings.Properties.Settings.Default.FileExtenstionSystemArchive, Studio.Settings.Properties.Settings.Default.OldFileExtenstionSystemArchive);
                dlg.DefaultExt = Studio.Settings.Properties.Settings.Default.FileExtenstionSystemArchive;
                dlg.AddExtension = true;
                dlg.CheckPathExists = true;
                dlg.InitialDirectory = Utils.FileUtils.GetDefaultDirectory();
                dlg.ValidateNames = true;
                dlg.RestoreDirectory = true;

                if (dlg.ShowDialog(ServicesManager.Get<IApplicationController>().GetActiveForm()) != DialogResult.OK)
                    return;

                pathToArchive = dlg.FileName;
            }

            ImportSystemToLocation(pathToArchive, dstElement, level);
        }

        /// <summary>
        /// Compacts the open system with a Compact worker, after refusing when any of its files is
        /// open.
        /// </summary>
        [CommandHandler("NodeCompactStorage")]
        public void OnStorageCompact(object sender, EventArgs e)
        {
            StorageProxy storageProxy = GetCurrentStorageProxy();

            if (storageProxy == null)
                return;

            if (CheckOpenedFiles(storageProxy))
                return;

            if (DataFacade.MainContainer.Container.Elements.Count <= 0)
                return;

            using (StorageOperationWorker worker = new StorageOperationWorker(DataFacade, storageProxy, StorageOperationWorker.StorageOperation.Compact))
            using (ProgressDialog dlg = ProgressDialog.Create(LanguageResources.GetString("UpdatingConfiguration"),
                string.Format(LanguageResources.CultureInformation, "{0}: {1}", LanguageResources.GetString("Compacting"), storageProxy.Name), BackgroundChoiceButtons.Nothing, worker, true))
            {
                dlg.Start(ServicesManager.Get<IApplicationController>().GetActiveForm());
            }
        }

        /// <summary>
        /// Serves both the root-level and the selected-node command; ExtractDevicesList tells them
        /// apart by the command name in the event args.
        /// </summary>
        [CommandHandler("NodeExportDataModelsForRoot")]
        [CommandHandler("NodeExportDataModels")]
        public void OnExportDataModels(object sender, EventArgs e)
        {
            DataModelsServiceManager dataModelsServiceManager = new DataModelsServiceManager();

            // A null path from the service manager means the user cancelled, and nothing is
            // exported.
            string exportProfileFilename = dataModelsServiceManager.GetExportPath();
            if (exportProfileFilename != null)
            {
                var deviceDataList = ExtractDevicesList(e);
                if (deviceDataList != null)
                    dataModelsServiceManager.ExportDataModels(deviceDataList, exportProfileFilename);
            }
        }

        /// <summary>
        /// Imports data models after the user confirms that changes need a restart. The service
        /// manager's rules must pass; when a system is open, it must also have no open files, which
        /// logs off devices; with no system open the import proceeds directly.
        /// </summary>
        [CommandHandler("NodeImportDataModelsForRoot")]
        [CommandHandler("NodeImportDataModels")]
        public void OnImportDataModels(object sender, EventArgs e)
        {
            if (StudioMessageBox.Show(ServicesManager.Get<IApplicationController>().GetActiveForm(),
                string.Format("{0} {1}", LanguageResources.GetString("ChangesToDataModelsWillOnlyBeEffectiveAfterS1StudioIsRestarted"), LanguageResources.GetString("DoYouWishToContinue")),
                LanguageResources.GetString("ImportingStudioDataModels"), MessageBoxButtons.OKCancel, MessageBoxIcon.Information) != 
                DialogResult.OK)
            {
                return;
            }

            DataModelsServiceManager dataModelsServiceManager = new DataModelsServiceManager();

            bool areRulesSatisfied = dataModelsServiceManager.GetRules().Check();
            if (areRulesSatisfied)
            {
                // CanUseStorageProxy is called only when a system is open, so its device log-off
                // happens only then.
                if ((GetCurrentStorageProxy() != null) && (CanUseStorageProxy() == false)) 
                    return;

                string importProfileFilename = dataModelsServiceManager.GetImportPath();
                if (importProfileFilename != null)
                    dataModelsServiceManager.ImportDataModels(importProfileFilename);
            }
        }

        /// <summary>
        /// Updates data models for the devices selected by the command, after confirmation and a
        /// rules check. Unlike import, an open system with no open files is required.
        /// </summary>
        [CommandHandler("NodeUpdateDataModelsForRoot")]
        [CommandHandler("NodeUpdateDataModels")]
        public void OnUpdateDataModels(object sender, EventArgs e)
        {
            if (StudioMessageBox.Show(ServicesManager.Get<IApplicationController>().GetActiveForm(),
                string.Format("{0} {1}", LanguageResources.GetString("ChangesToDataModelsWillOnlyBeEffectiveAfterS1StudioIsRestarted"), LanguageResources.GetString("DoYouWishToContinue")),
                LanguageResources.GetString("UpdatingStudioDataModels"), MessageBoxButtons.OKCancel, MessageBoxIcon.Information) != 
                DialogResult.OK)
            {
                return;
            }

            DataModelsServiceManager dataModelsServiceManager = new DataModelsServiceManager();

            bool areRulesSatisfied = dataModelsServiceManager.GetRules().Check();
            if (areRulesSatisfied) 
            {
                bool canUseStorageProxy = CanUseStorageProxy();
                if (canUseStorageProxy == true)
                {
                    var deviceDataList = ExtractDevicesList(e);
                    if (deviceDataList != null)
                        dataModelsServiceManager.UpdateDataModels(deviceDataList);
                }
            }
        }

        /// <summary>
        /// Reloads the current storage with a Reload worker; on success the container is refreshed
        /// and the storage reselected, as after a load.
        /// </summary>
        void ReloadStorage()
        {
            StorageProxy storageProxy = GetCurrentStorageProxy();

            using (StorageOperationWorker worker = new StorageOperationWorker(DataFacade, storageProxy, StorageOperationWorker.StorageOperation.Reload))
            {
                bool cancelable = true;
                using (ProgressDialog dlg = ProgressDialog.Create(LanguageResources.GetString("ReloadData"),
                    string.Format(LanguageResources.CultureInformation, "{0}: {1}", LanguageResources.GetString("Reload"), storageProxy.Name), BackgroundChoiceButtons.Nothing, worker, cancelable))
                {
                    dlg.Start(ServicesManager.Get<IApplicationController>().GetActiveForm());
                }

                if (worker.Succeeded)
                {
                    DataFacade.MainContainer.UpdateAsync(storageProxy.TypedData, storageProxy.TypedData);
                    DataFacade.SelectedElement = storageProxy;
                }
            }
        }

        /// <summary>
        /// Chooses devices by the command that raised the event: root commands take the root scope,
        /// the plain commands take the selected-node scope. Non-command args or another command
        /// name give an empty array, not null.
        /// </summary>
        private DataDevice[] ExtractDevicesList(EventArgs e)
        {
            var ea = e as CommandEventArgs;

            var selectedDeviceList = new List<DataDevice>();

            // The command name is the only input; sender and the selection in the event args are
            // not used.
            if (ea != null)
                switch (ea.CommandName)
                {
                    case "NodeExportDataModelsForRoot":
                    case "NodeUpdateDataModelsForRoot":
                        selectedDeviceList = Utils.DmmsUtils.GetFilteredDataDevices(DataFacade, Utils.DmmsUtils.DeviceScopeContext.dscRoot);
                        break;
                    case "NodeExportDataModels":
                    case "NodeUpdateDataModels":
                        selectedDeviceList = Utils.DmmsUtils.GetFilteredDataDevices(DataFacade, Utils.DmmsUtils.DeviceScopeContext.dscSelectedNode);
                        break;
                }

            // Converting the list to an array gives the data-model service a fixed set of devices.
            return selectedDeviceList.ToArray();
        }

        /// <summary>
        /// The quick-connect and scan-network commands open the same dialog and differ only in the
        /// flag passed.
        /// </summary>
        [CommandHandler("ShowCreateOpenStorageQuickConnectDialog")]
        public void OnCreateOpenSystemQuickConnectDialog(object sender, EventArgs args)
        {
            ShowCreateOpenSystemDialog(false);
        }

        [CommandHandler("ShowCreateOpenStorageScanNetworkDialog")]
        public void OnCreateOpenSystemScanNetworkDialog(object sender, EventArgs args)
        {
            ShowCreateOpenSystemDialog(true);
        }

        /// <summary>
        /// Shows the create-or-open dialog modally over the active form; its result is not read
        /// here.
        /// </summary>
        public void ShowCreateOpenSystemDialog(bool isScanNetwork)
        {
            using (CreateOpenSystemDialog frm = new CreateOpenSystemDialog(isScanNetwork))
            {
                frm.ShowDialog(ServicesManager.Get<IApplicationController>().GetActiveForm());
            }
        }

        /// <summary>
        /// Runs the close-connection dialog through its presenter for the given logged-on devices;
        /// the close-studio button is hidden because only a system node is being closed. Cancel
        /// from the presenter stops the caller's removal or delete.
        /// </summary>
        private DialogResult ShowLogOffDialogCustomizedForNodeRemoval(List<IDeviceProxy> logOnDeviceList)
        {
            using (CloseConnectionDialog presentedDialog = new CloseConnectionDialog())
            {
                presentedDialog.ShowCloseStudioButton = false;

                var presenter = new CloseConnectionDialogPresenter(presentedDialog, DeviceConnectionManager, DataFacade);
                return presenter.Start(logOnDeviceList);
            }
        }

        /// <summary>
        /// Relabels this module's menus, then passes the studio language on to the external tool
        /// through ChangeWavewinLanguage. Each failed precondition (no install path, missing
        /// folder, no language) writes a warning and stops without touching the tool.
        /// </summary>
        [CommandHandler("ChangeLanguage")]
        public void OnChangeLanguage(object sender, EventArgs args)
        {
            ChangeLanguage();

            String currentStudioLang = Studio.Registry.Settings.Instance.Language;
            String studioPath = Melrovex.Registry.AppRegistry.GetValueAsString("Path");
            String serviceName = "Wavewin";

            // The install path is read here only to validate it; ChangeWavewinLanguage reads it
            // again for older OS versions.
            if (string.IsNullOrEmpty(studioPath))
            {
                EventLogger.Instance.WriteWarning(String.Format("Unable to change the language of the {0}. " +
                    "Cause: Tortenor Studio installation path cannot be retrieved from the registry.", serviceName));
                return;
            }

            if (!Directory.Exists(studioPath))
            {
                EventLogger.Instance.WriteWarning(String.Format("Unable to change the language of the {0}. " +
                    "Cause: Tortenor Studio installation path retrieved from the registry is invalid ({1}).", serviceName, studioPath));
                return;
            }

            if (string.IsNullOrEmpty(currentStudioLang))
            {
                EventLogger.Instance.WriteWarning(String.Format("Unable to change the language of the {0}. " +
                    "Cause: Cannot retrieve current Tortenor Studio language from the registry.", serviceName));
                return;
            }

            ChangeWavewinLanguage(currentStudioLang);
        }

        /// <summary>
        /// Writes a numeric language code into the tool's language file. The culture name is mapped
        /// case-insensitively, for example "fr-fr" becomes "FR-FR" and code 2; unknown names fall
        /// back to code 1 with a warning. A locked file or a failed write only logs a warning.
        /// </summary>
        private static void ChangeWavewinLanguage(String language)
        {
            const String serviceName = "Wavewin";

            String wavewinSettingsFolder;

            // On OS major versions above 5 the settings folder sits under local application data;
            // otherwise it is under the install path from the registry.
            if (Environment.OSVersion.Version.Major > 5)
                wavewinSettingsFolder = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "Wavewin");
            else
                wavewinSettingsFolder = Path.Combine(Melrovex.Registry.AppRegistry.GetValueAsString("Path"), "WaveWin");

            // The folder is created only in the application-data case; in the other case it must
            // already exist for the write to succeed.
            if (!Directory.Exists(wavewinSettingsFolder) && Environment.OSVersion.Version.Major > 5)
                Directory.CreateDirectory(wavewinSettingsFolder);

            const String WAVEWIN_SETTINGS_FILE_NAME = "APLANG.INI";

            Int32 designatedLanguageId;

            var filePath = Path.Combine(wavewinSettingsFolder, WAVEWIN_SETTINGS_FILE_NAME);

            // ToUpper lets "en-gb", "En-GB" and "EN-GB" all reach the first case and give code 1.
            switch (language.ToUpper())
            {
                case "EN-GB":
                    designatedLanguageId = 1;
                    break;

                case "FR-FR":
                    designatedLanguageId = 2;
                    break;

                case "ES-ES":
                    designatedLanguageId = 3;
                    break;

                case "DE-DE":
                    designatedLanguageId = 4;
                    break;

                // Any other culture still writes code 1, so the file is updated even when the
                // language is unsupported.
                default:
                    designatedLanguageId = 1;

                    String message = string.Format("Unable to change the language of the {0}. " +
                        "Cause: Specified language is unavailable. English language will be used instead.",
                        serviceName);

                    EventLogger.Instance.WriteWarning(message);
                    break;
            }

            // A file reported as locked is not written, on the assumption stated in the warning
            // that the tool is running.
            if (Data.Driver.Utilities.ToolsLanguageChangeUtils.FileLocked(filePath))
            {
                String warningText = string.Format("Unable to change the language of the {0}. " +
                    "Cause: {0} is probably in use.", serviceName);
                EventLogger.Instance.WriteWarning(warningText);
            }
            else
            {
                try
                {
                    // The code is written as its decimal text, for example "4" for DE-DE, at the
                    // start of the file.
                    using (var fs = new FileStream(filePath, FileMode.OpenOrCreate))
                    using (var writer = new StreamWriter(fs))
                    {
                        writer.Write(designatedLanguageId);
                        writer.Close();
                    }
                }
                catch
                {
                    String warningText = string.Format("Unable to change the language of the {0}. Cause: Cannot write data to the language file ({1}).",
                        serviceName, filePath);
                    EventLogger.Instance.WriteWarning(warningText);
                }
            }
        }

        /// <summary>
        /// Disposes the main-page menu items once and then always calls the base Dispose; mDisposed
        /// is set only for an explicit dispose, so a finalizer call leaves it false.
        /// </summary>
        protected override sealed void Dispose(bool disposing)
        {
            // Second and later calls return without touching the already disposed items or calling
            // the base again.
            if (mDisposed)
                return;

            try
            {
                if (disposing)
                {
                    mNewSystemTSMI.Dispose();
                    mOpenSystemTSMI.Dispose();
                    mDeleteSystemTSMI.Dispose();
                    mCloseSystemTSMI.Dispose();
                    mSystemRecentItemsTSS.Dispose();
                    mExportSystemTSMI.Dispose();
                    mExportDevicesListTSMI.Dispose();
                    mCompactSystemTSMI.Dispose();
                    mSynchronizeSystemTSMI.Dispose();
                    mConvertSettingsFiles.Dispose();
                    mExportDataModelsTSMI.Dispose();
                    mImportDataModelsTSMI.Dispose();
                    mUpdateDataModelsTSMI.Dispose();
                    mImportSystemElementsTSMI.Dispose();
                    mImportSclFileTSMI.Dispose();
                    mImportExportTSS.Dispose();
                    mMRUSystemsTSMI.Dispose();
                }
            }
            finally
            {
                // Placed in finally so the base class is disposed even if disposing an item
                // throws.
                base.Dispose(disposing);

                if (disposing)
                    mDisposed = true;
            }
        }

        /// <summary>
        /// Synchronizes the open system with another system file or archive picked by the user. It
        /// closes open documents, offers a backup export, closes the open system without a prompt,
        /// runs the synchronization dialog on the old and new paths, and finally reopens the old
        /// system and unlocks the studio.
        /// </summary>
        [CommandHandler("SynchronizeSystem")]
        public void OnSynchronizeSystem(object sender, EventArgs e)
        {
            string newSystemPath = string.Empty;
            string oldSystemPath = string.Empty;
            bool backupExists = false;

            try
            {

                if (!CloseAllOpenedDocuments())
                    return;

                StorageProxy storageProxy = GetCurrentStorageProxy();
                if (storageProxy == null)
                    return;

                // Captured before the system is closed so the finally block can reopen it.
                oldSystemPath = storageProxy.TypedData.Path;

                Form commandForm = ServicesManager.Get<IApplicationController>().GetActiveForm();
                DialogResult systemBackup = StudioMessageBox.Show(commandForm, string.Format("{0}?", LanguageResources.GetString("WouldYouLikeToBackupSystemQuestion")), LanguageResources.GetString("Question"), MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question);

                // Cancel at the backup question leaves the system open and untouched; backupExists
                // is still false, so the finally block does not reopen.
                if (systemBackup == DialogResult.Cancel)
                    return;

                if (systemBackup == DialogResult.Yes)
                    ExportSystem(storageProxy, false);

                // Set after either Yes or No, so every later exit reopens the old path. If the
                // user then cancels the file dialog, OpenSystem sees the same path still open and
                // does nothing.
                backupExists = true;
                CommandManager.GetCommand("LockStudioSimple").Execute();

                using (OpenFileDialog dialog = new OpenFileDialog())
                {
                    dialog.RestoreDirectory = true;
                    dialog.Title = Melrovex.Globalization.LanguageResources.GetString("PleaseSelectStudioSystemToSynchronizeWith");
                    // Four filter entries: system with current and old extension, then archive
                    // with current and old extension.
                    dialog.Filter = string.Format(LanguageResources.CultureInformation, "{0} (*.{1})|*.{1}|{0} (*.{2})|*.{2}|{3} (*.{4})|*.{4}|{3} (*.{5})|*.{5}", 
                        LanguageResources.GetString("System"), Studio.Settings.Properties.Settings.Default.FileExtenstionSystem, Studio.Settings.Properties.Settings.Default.OldFileExtenstionSystem,
                        LanguageResources.GetString("SystemArchive"), Studio.Settings.Properties.Settings.Default.FileExtenstionSystemArchive, Studio.Settings.Properties.Settings.Default.OldFileExtenstionSystemArchive);
                    dialog.AddExtension = true;
                    dialog.ValidateNames = true;
                    dialog.CheckPathExists = true;
                    dialog.DefaultExt = Studio.Settings.Properties.Settings.Default.FileExtenstionSystem;

                    if (dialog.ShowDialog(commandForm) != System.Windows.Forms.DialogResult.OK)
                        return;

                    newSystemPath = dialog.FileName;
                }

                // If closing the open system fails or is cancelled, synchronization stops and the
                // finally block's reopen is a no-op for the same path.
                bool result = RemoveStorageWithoutQuestion(storageProxy);

                if (result == false)
                    return;

                // The dialog works on the old path, the new path and the data facade's drivers;
                // this method reads no result from it.
                using (SystemSynchronizationDialog synchronizationDialog = new SystemSynchronizationDialog(oldSystemPath, newSystemPath, DataFacade.Drivers))
                {
                    synchronizationDialog.ShowDialog(commandForm);
                }
            }
            catch (Exception exc)
            {
                EventLogger.Instance.WriteException(exc);
            }
            finally
            {
                // The old system is reopened after synchronization, errors, or a cancelled file
                // pick, and UnlockStudio runs after that reopen.
                if (backupExists)
                {
                    OpenSystem(oldSystemPath);
                }

                CommandManager.GetCommand("UnlockStudio").Execute();
            }
        }

        /// <summary>
        /// Closes every open document after the user agrees. Returns false when the user cancels
        /// the prompt or any modifiable document declines its modification check, in which case no
        /// document is closed; returns true with no prompt when nothing is open.
        /// </summary>
        bool CloseAllOpenedDocuments()
        {
            // The prompt appears only when at least one file is open.
            if (FilesManager.OpenFiles.Count > 0)
            {
                string question = String.Format("{0}. {1}.{2}{3}.", 
                    Melrovex.Globalization.LanguageResources.GetString("SomeFilesAreOpened"),
                    Melrovex.Globalization.LanguageResources.GetString("CorrespondingTabsHaveToBeClosed"),
                    Environment.NewLine,
                    Melrovex.Globalization.LanguageResources.GetString("ApplicationWillCloseTheseFilesAutomatically"));

                DialogResult result = 
                    StudioMessageBox.Show(ServicesManager.Get<IApplicationController>().GetActiveForm(), question, LanguageResources.GetString("Warning"), MessageBoxButtons.OKCancel, MessageBoxIcon.Warning);

                if (DialogResult.OK != result)
                    return false;
            }

            // search for opened document
            var openedDocumentList = new List<Form>();
            // All checks run before any form is closed, so a single refusal leaves every document
            // open.
            foreach (KeyValuePair<IFileProxy, Form> pair in FilesManager.OpenFiles)
            {
                IModificableDocumentView documentView = pair.Value as IModificableDocumentView;

                if (documentView != null && !documentView.CheckModification())
                    return false;

                openedDocumentList.Add(pair.Value);
            }

            // Each modifiable form is told to stop checking modification before it closes, because
            // its check has already been passed above.
            foreach (var form in openedDocumentList)
            {
                IModificableDocumentView modificableForm = form as IModificableDocumentView;
                if (modificableForm != null)
                    modificableForm.StopCheckingModification();

                form.Close();
            }

            return true;
        }


        /// <summary>
        /// Returns the explorer panel's selected node as a TLV element; a null result is what the
        /// substation, voltage-level and bay handlers test for.
        /// </summary>
        private TLVElement GetStudioExplorerSelectedElement()
        {
            return (ExtenstionSites[KnownExtensionSites.PanelExplorer] as PanelExplorer).SelectedNodeTLV;
        }

        private TLVElement GetStudioExplorerRootElement()
        {
            return (ExtenstionSites[KnownExtensionSites.PanelExplorer] as PanelExplorer).TLVRootElement;
        }

        /// <summary>
        /// Opens the export-files dialog for the open system while the studio is locked,
        /// remembering the last export folder in mLastExportFilesPath for the next call.
        /// </summary>
        [CommandHandler("ExportFiles")]
        public void OnExportFiles(object sender, EventArgs e)
        {
            if (!ViewModulesCollection.Instance.Contains("Studio.View.Module.General.ViewModule"))
                return;

            General.ViewModule generalViewModule = ViewModulesCollection.Instance["Studio.View.Module.General.ViewModule"] as General.ViewModule;

            if (generalViewModule == null)
                return;

            StorageProxy storageProxy = GetCurrentStorageProxy();

            if (storageProxy == null)
                return;

            // The last path from the previous run seeds the dialog; it is null until the first
            // export dialog has closed.
            using (ExportFilesDialog filesDialog = new ExportFilesDialog(storageProxy, generalViewModule.NodeHelpers, FilesManager, mLastExportFilesPath))
            {
                CommandManager.GetCommand("LockStudioSimple").Execute();

                filesDialog.ShowDialog();

                // Stored after the modal dialog closes, so the next export starts where this one
                // left off.
                mLastExportFilesPath = filesDialog.LastExportPath;

                filesDialog.Dispose();

                CommandManager.GetCommand("UnlockStudio").Execute();
            }
        }

        /// <summary>
        /// Opens the settings-file conversion dialog for the open system, after checking that it
        /// holds at least one qualifying file; the last conversion folder is kept in
        /// mLastConvertFilesPath.
        /// </summary>
        [CommandHandler("ConvertSettingsFiles")]
        public void OnConvertSettingsFiles(object sender, EventArgs e)
        {
            if (!ViewModulesCollection.Instance.Contains("Studio.View.Module.General.ViewModule"))
                return;

            var generalViewModule = ViewModulesCollection.Instance["Studio.View.Module.General.ViewModule"] as General.ViewModule;

            if (generalViewModule  == null)
                return;

            var storageProxy = GetCurrentStorageProxy();

            if (storageProxy == null)
                return;

            // Selects data files whose parent is a file folder with FolderTypeId 1 and whose
            // protocol type is not ETHERNET.
            var dataDevices = storageProxy.Data.GetAllChildrenByType<DataFile>()
                .Where(f =>
                {
                    var folder = f.Parent as DataFileFolder;
                    return folder != null && folder.FolderTypeId == 1 && f.ProtocolType != (int)ProtocolTypeEnum.ETHERNET;
                });

            // Count enumerates the query once; with zero matches a warning is shown and no dialog
            // opens.
            int count = dataDevices.Count();

            if (count == 0)
            {
                StudioMessageBox.Show(ServicesManager.Get<IApplicationController>().GetActiveForm(),
                                                   LanguageResources.GetString("ConvertNoSettingsFiles") + ".",
                                                   LanguageResources.GetString("Warning"), MessageBoxButtons.OK, MessageBoxIcon.Warning);
                return;
            }

           using (ConvertSettingsFilesDialog filesDialog = new ConvertSettingsFilesDialog(storageProxy, generalViewModule.NodeHelpers, FilesManager, mLastConvertFilesPath, DataFacade))
            {
                CommandManager.GetCommand("LockStudioSimple").Execute();

                filesDialog.ShowDialog();

                mLastConvertFilesPath = filesDialog.LastConvertPath;

                filesDialog.Dispose();

                CommandManager.GetCommand("UnlockStudio").Execute();
            }
        }

        /// <summary>
        /// Opens the dialog that saves device settings into print files for the open system, with
        /// the studio locked while it is shown.
        /// </summary>
        [CommandHandler("P30SaveInPrintFiles")]
        public void OnP30SaveInPrintFiles(object sender, EventArgs e)
        {
            if (!ViewModulesCollection.Instance.Contains("Studio.View.Module.General.ViewModule"))
                return;

            General.ViewModule generalViewModule = ViewModulesCollection.Instance["Studio.View.Module.General.ViewModule"] as General.ViewModule;

            if (generalViewModule == null)
                return;

            StorageProxy storageProxy = GetCurrentStorageProxy();

            if (storageProxy == null)
                return;

            using (SavePx30SettingsInPrintFilesDialog saveInPrintFilesDialog = new SavePx30SettingsInPrintFilesDialog(storageProxy, generalViewModule.NodeHelpers, FilesManager, DataFacade))
            {
                CommandManager.GetCommand("LockStudioSimple").Execute();

                saveInPrintFilesDialog.ShowDialog();

                saveInPrintFilesDialog.Dispose();

                CommandManager.GetCommand("UnlockStudio").Execute();
            }

        }

        /// <summary>
        /// Remembered between calls of OnExportFiles and OnConvertSettingsFiles so each dialog
        /// reopens at the folder last used; both start as null.
        /// </summary>
        string mLastExportFilesPath;
        string mLastConvertFilesPath;
    }
}
