/*
 * Runs the studio's general module: install points file utilities at the files manager, hooks the
 * container's name-clash event, fills two language menus and registers the node helpers, and
 * uninstall undoes the first two steps and removes the first storage. Command handlers bound by
 * name (NodeRemove, NodeDelete, NodeModify and the NodeAdd family) act on
 * DataFacade.SelectedElement through dialogs. Renames flow from OnNodeModify into UpdateNode,
 * which validates the name, corrects file extensions, renames storages on disk and rolls names
 * back when persisting fails. Deletion goes through DeleteElement, which may log off connected
 * devices first and then prunes the connection manager's logged-on list. Dialog and menu work is
 * sent to the owning UI thread through Invoke when a call arrives on another thread.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.IO;
using System.Text;
using System.Windows.Forms;
using Studio.Data.Facade;
using Studio.Data.Facade.Workers;
using Studio.Data.Library;
using Studio.Data.Library.Device;
using Studio.Data.Library.Device.Connection;
using Studio.Data.Model;
using Studio.Data.Model.Configuration;
using Studio.Data.Model.Events;
using Studio.Data.Model.Exceptions;
using Studio.Infrastructure;
using Studio.Logger;
using Studio.MsgBox;
using Studio.Security;
using Studio.View.Controls.Dialog;
using Studio.View.Module.General.Dialogs;
using Studio.View.Module.General.Utils;
using Studio.View.Module.Security.Dialogs;
using Studio.View.Library.Classes;

namespace Studio.View.Module.General
{
    /// <summary>
    /// ToolModule
    /// </summary>
    public class ViewModule : Library.Module.AbstractViewModule
    {
        /// <summary>
        /// Gets or sets the device connection manager.
        /// </summary>
        /// <value>
        /// The device connection manager.
        /// </value>
        [ServiceInjection(typeof(Studio.Security.IDeviceConnectionManager))]
        public IDeviceConnectionManager DeviceConnectionManager { get; set; }

        /// <summary>
        /// The mHelpers
        /// </summary>
        private readonly NodeHelper.NodeHelperCollection mHelpers = new NodeHelper.NodeHelperCollection();

        /// <summary>
        /// Initializes a new instance of the <see cref="ViewModule"/> class.
        /// </summary>
        public ViewModule()
            : base()
        {
        }

        /// <summary>
        /// Gets the node helpers.
        /// </summary>
        /// <value>
        /// The node helpers.
        /// </value>
        public NodeHelper.NodeHelperCollection NodeHelpers
        {
            // Returns the same collection that OnInstall fills, so it holds no helpers until
            // install has run.
            get
            {
                return mHelpers;
            }
        }

        /// <summary>
        /// Called when [install].
        /// </summary>
        protected override void OnInstall()
        {
            // OnUninstall passes null here again, so the two calls form a pair around the module's
            // lifetime.
            FileUtils.SetFilesManager(FilesManager);
            // From now on every name clash reported by the main container reaches OnElementExists;
            // OnUninstall removes the handler so the container stops calling into an uninstalled
            // module.
            DataFacade.MainContainer.ElementExists += OnElementExists;

            // The two menu builders run the same steps against different extension sites, the main
            // menu strip and the start page menu strip; each returns quietly when its strip or its
            // mLanguageTSMI item cannot be found.
            InstallLanguageMenu();
            InstallLanguageMenuStartPage();

            // initialize node delegates
            mHelpers.Add(new NodeHelper.UnsupportedNodeHelper());
            // Sixteen helpers are appended in this sequence, from UnsupportedNodeHelper to
            // AbstractFileNodeHelper, and their position in the collection follows the order of
            // these calls, so a new helper lands wherever its call is placed.
            mHelpers.Add(new NodeHelper.ContainerNodeHelper());
            mHelpers.Add(new NodeHelper.StorageNodeHelper());
            mHelpers.Add(new NodeHelper.SubStationNodeHelper());
            mHelpers.Add(new NodeHelper.VoltageLevelNodeHelper());
            mHelpers.Add(new NodeHelper.BayNodeHelper());
            mHelpers.Add(new NodeHelper.ConnectionFolderNodeHelper());
            mHelpers.Add(new NodeHelper.ReadoutFolderNodeHelper());
            mHelpers.Add(new NodeHelper.SettingsFolderNodeHelper());
            mHelpers.Add(new NodeHelper.MenuTextFolderNodeHelper());
            mHelpers.Add(new NodeHelper.EventsFolderNodeHelper());
            mHelpers.Add(new NodeHelper.DisturbancesFolderNodeHelper());
            mHelpers.Add(new NodeHelper.IEC61850FolderNodeHelper());
            mHelpers.Add(new NodeHelper.IEC61850Ed2FolderNodeHelper());
            mHelpers.Add(new NodeHelper.UserDataFolderNodeHelper());
            mHelpers.Add(new NodeHelper.AbstractFileNodeHelper());
        }

        /// <summary>
        /// Called when [uninstall].
        /// </summary>
        protected override void OnUninstall()
        {
            // Undoes the first two steps of OnInstall in the same order, dropping the files
            // manager and the name-clash handler.
            FileUtils.SetFilesManager(null);
            DataFacade.MainContainer.ElementExists -= OnElementExists;

            // The guard avoids indexing an empty container; when elements exist, only element 0 is
            // cast to DataStorage and handed to RemoveStorage.
            if (DataFacade.MainContainer.Container.Elements.Count > 0)
            {
                DataStorage storage = DataFacade.MainContainer.Container.Elements[0] as DataStorage;
                DataFacade.MainContainer.RemoveStorage(storage);
            }
        }

        /// <summary>
        /// Releases unmanaged and - optionally - managed resources
        /// </summary>
        /// <param name="dispose"><c>true</c> to release both managed and unmanaged resources; <c>false</c> to release only unmanaged resources.</param>
        protected override void Dispose(bool dispose)
        {
            // The finally block lets the base class dispose even when Release throws; the
            // exception still leaves this method once base.Dispose has run.
            try
            {
                if (this.DataFacade != null)
                {
                    this.DataFacade.Release();
                }
            }
            finally
            {
                base.Dispose(dispose);
            }
        }

        /// <summary>
        /// Gets the name of the tool.
        /// </summary>
        /// <value>
        /// The name of the tool.
        /// </value>
        public override string Name
        {
            get
            {
                // The same fixed text is returned on every call, independent of the selected UI
                // language.
                return "GeneralModule";
            }
        }

        /// <summary>
        /// The delegate for the element exists handler
        /// </summary>
        private delegate void DelegateElementExist(object sender, ElementExistsEventArgs e);

        /// <summary>
        /// The delegate element maintain result delegate method
        /// </summary>
        private delegate ElementMaintainResult DelegatePStringPStringPBoolPBoolPIntRElementMaintainResult(string param1, string param2, bool param3, bool param4, int param5);

        /// <summary>
        /// Shows the rename dialog.
        /// </summary>
        /// <param name="elementName">Name of the element.</param>
        /// <param name="elementDescription">The element description.</param>
        /// <param name="isNameEditable">if set to <c>true</c> [is name editable].</param>
        /// <param name="isDescriptionEditable">if set to <c>true</c> [is description editable].</param>
        /// <param name="maxNameLength">Maximum length of the name.</param>
        /// <returns>the element name, description and dialog result state</returns>
        public ElementMaintainResult ShowRenameDialog(string elementName, string elementDescription, bool isNameEditable, bool isDescriptionEditable, int maxNameLength)
        {
            // The active form serves two roles: its thread decides whether marshalling is needed,
            // and it is the fallback owner of the dialog.
            Form form = ServicesManager.Get<IApplicationController>().GetActiveForm();

            // A caller on another thread, such as OnElementExists, re-enters this method on the
            // form's thread; the five arguments are boxed in the delegate's parameter order, and
            // Invoke waits until the dialog closes and hands back the ElementMaintainResult.
            if (form.InvokeRequired)
            {
                object[] paramArray = { elementName, elementDescription, isNameEditable, isDescriptionEditable, maxNameLength };
                return (ElementMaintainResult)form.Invoke(new DelegatePStringPStringPBoolPBoolPIntRElementMaintainResult(ShowRenameDialog), paramArray);
            }
            else
            {
                // The dialog is disposed at the end of the using block, after its name,
                // description and result have been copied into the result object.
                using (ElementMaintainDialog dlg = new ElementMaintainDialog(Melrovex.Globalization.LanguageResources.GetString("Renaming") + "..."))
                {
                    dlg.ElementName = elementName;
                    dlg.ElementDescription = elementDescription;
                    dlg.ElementNameEditable = isNameEditable;
                    dlg.ElementDescriptionEditable = isDescriptionEditable;

                    // A zero or negative limit keeps the dialog's own maximum; OnElementExists
                    // passes 0 for elements that have no proxy.
                    if (maxNameLength > 0)
                    {
                        dlg.MaxNameLength = maxNameLength;
                    }

                    //get active modal form
                    Form ownerForm = form;
                    // Application.OpenForms is walked in its own order and the first modal form
                    // becomes the owner, so the rename dialog is parented to a modal dialog that
                    // is already open; with no modal form the active form stays the owner.
                    foreach (Form openedForm in Application.OpenForms)
                        if (openedForm.Modal)
                        {
                            ownerForm = openedForm;
                            break;
                        }

                    // The dialog result travels with the edited texts; callers check it for OK
                    // before using name or description.
                    ElementMaintainResult result = new ElementMaintainResult();
                    result.dialogResult = dlg.ShowDialog(ownerForm);
                    result.name = dlg.ElementName;
                    result.description = dlg.ElementDescription;

                    return result;
                }
            }
        }

        /// <summary>
        /// Checks the opened files.
        /// </summary>
        /// <param name="selection">The selection.</param>
        /// <returns><c>true</c> if file is not opened, <c>false</c> otherwise</returns>
        public bool CheckOpenedFiles(IElementProxy selection)
        {
            // A null selection returns false, the same answer as a blocked rename, so callers just
            // stop.
            if (null == selection)
            {
                return false;
            }

            // First case: the selected element is itself a file that the files manager has open;
            // the user sees why the name cannot change and false comes back.
            if (selection is IFileProxy && FilesManager.OpenFiles.Contains(selection as IFileProxy))
            {
                StringBuilder sb = new StringBuilder();
                sb.AppendFormat("{0}. ", Melrovex.Globalization.LanguageResources.GetString("CannotChangeName"));
                sb.AppendFormat("{0}.", Melrovex.Globalization.LanguageResources.GetString("SelectedFileIsOpenForEditing"));
                StudioMessageBox.Show(ServicesManager.Get<IApplicationController>().GetActiveForm(), sb.ToString(),
                    Melrovex.Globalization.LanguageResources.GetString("Error"), MessageBoxButtons.OK, MessageBoxIcon.Error);
                return false;
            }

            // Second case: one or more files collected under the selected element's data are open;
            // any non-empty result array blocks the change with its own message.
            if (FilesManager.CheckOpenedFiles(DataFacade.GetSubFiles(selection.Data)).Length != 0)
            {
                StringBuilder sb = new StringBuilder();
                sb.AppendFormat("{0}.", Melrovex.Globalization.LanguageResources.GetString("TheNameCannotChangedBecauseAnAssociatedFileIsOpen"));
                StudioMessageBox.Show(ServicesManager.Get<IApplicationController>().GetActiveForm(), sb.ToString(),
                    Melrovex.Globalization.LanguageResources.GetString("Error"), MessageBoxButtons.OK, MessageBoxIcon.Error);
                return false;
            }

            // True means neither the element nor any file under it is open, so a rename may go
            // ahead.
            return true;
        }

        #region Associated extensions: commands & events handlers

        /// <summary>
        /// Installs the language menu to the start page for the given culture name
        /// </summary>
        private void InstallLanguageMenuStartPage()
        {
            // get main menustrip
            MenuStrip mainMenuStrip = ExtenstionSites[KnownExtensionSites.StartPageMainMenuStrip] as MenuStrip;

            // A null strip means this extension site has no menu strip, and the start page simply
            // gets no language entries.
            if (mainMenuStrip == null)
            {
                return;
            }

            // Re-runs the whole method on the strip's UI thread and returns, so the menu below is
            // only changed on its owning thread.
            if (mainMenuStrip.InvokeRequired)
            {
                mainMenuStrip.Invoke(new MethodInvoker(InstallLanguageMenuStartPage));
                return;
            }

            // find available languages menu items
            ToolStripItem[] items = mainMenuStrip.Items.Find("mLanguageTSMI", true);

            // The true argument makes Find search nested menus as well; with no item named
            // mLanguageTSMI there is nothing to fill.
            if (items == null || items.Length == 0)
            {
                return;
            }

            // insert dynamic content
            ToolStripMenuItem mLanguageTSMI = items[0] as ToolStripMenuItem;


            // Any exception while reading the languages or building items ends in the error box
            // and the log; items added before the failure remain in the menu.
            try
            {
                // The current culture name read under the key culture decides which language item
                // gets the check mark.
                string cultureName = Melrovex.Globalization.LanguageResources.GetString("culture");

                // add languages dynamic items
                foreach (KeyValuePair<string, string> pair in Melrovex.Globalization.LanguageResources.AvailableLanguages)
                {
                    // Each pair yields one item: the value is the visible text and the key goes
                    // into Tag, where OnLanguageMenuItemClick reads it back. Example: three
                    // available languages add three items, and only the one whose key equals
                    // cultureName is checked.
                    ToolStripMenuItem subItem = new ToolStripMenuItem(pair.Value);
                    subItem.Tag = pair.Key;
                    ApplicationController.SetFontNameAndFontSizeForControls(@"Tahoma", 8.25f, subItem);
                    mLanguageTSMI.DropDownItems.Add(subItem);
                    // string.Equals(object) compares the boxed Tag with the culture name ordinally
                    // and case-sensitively, so a key differing only in case is not checked.
                    subItem.Checked = cultureName.Equals(subItem.Tag);
                    subItem.Click += OnLanguageMenuItemClick;
                }

                // disable the item if only one language is supported
                if (mLanguageTSMI.DropDownItems.Count == 1)
                {
                    // The count includes any entries the menu already had, so this disables the
                    // single entry only when the menu ends with exactly one item.
                    mLanguageTSMI.DropDownItems[0].Enabled = false;
                }
            }
            catch (Exception ex)
            {
                // Users see only the localized load error; the exception details go to the event
                // log.
                StudioMessageBox.Show(ServicesManager.Get<IApplicationController>().GetActiveForm(),
                    Melrovex.Globalization.LanguageResources.GetString("CannotLoadLanguageFiles"),
                    Melrovex.Globalization.LanguageResources.GetString("Error"),
                    System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error);
                EventLogger.Instance.WriteException(ex);
            }
        }

        /// <summary>
        /// Installs the language menu for the given culture name
        /// </summary>
        private void InstallLanguageMenu()
        {
            // get main menustrip
            MenuStrip mainMenuStrip = ExtenstionSites[KnownExtensionSites.MainMenuStrip] as MenuStrip;

            // Same steps as the start page builder, but reading the MainMenuStrip extension site;
            // a missing strip ends the method without a message.
            if (mainMenuStrip == null)
            {
                return;
            }

            if (mainMenuStrip.InvokeRequired)
            {
                // Re-invokes itself on the strip's thread, so the lookup and item creation below
                // always run on the thread that owns the strip.
                mainMenuStrip.Invoke(new MethodInvoker(InstallLanguageMenu));
                return;
            }

            // find available languages menu items
            ToolStripItem[] items = mainMenuStrip.Items.Find("mLanguageTSMI", true);

            // No mLanguageTSMI anywhere in the strip's item tree means the main menu gets no
            // language choices.
            if (items == null || items.Length == 0)
            {
                return;
            }

            // insert dynamic content
            ToolStripMenuItem mLanguageTSMI = items[0] as ToolStripMenuItem;


            try
            {
                // Read once before the loop, so every item is compared against the same culture
                // name.
                string cultureName = Melrovex.Globalization.LanguageResources.GetString("culture");

                // add languages dynamic items
                foreach (KeyValuePair<string, string> pair in Melrovex.Globalization.LanguageResources.AvailableLanguages)
                {
                    // The item shows the language's display value, while Tag keeps the key that
                    // the click handler assigns to LanguageResources.Language.
                    ToolStripMenuItem subItem = new ToolStripMenuItem(pair.Value);
                    subItem.Tag = pair.Key;
                    ApplicationController.SetFontNameAndFontSizeForControls(@"Tahoma", 8.25f, subItem);
                    mLanguageTSMI.DropDownItems.Add(subItem);
                    // The check mark is set after the item is added; the comparison is ordinal, so
                    // keys must match the culture name exactly.
                    subItem.Checked = cultureName.Equals(subItem.Tag);
                    subItem.Click += OnLanguageMenuItemClick;
                }

                // disable the item if only one language is supported
                if (mLanguageTSMI.DropDownItems.Count == 1)
                {
                    // With a single entry in the drop-down, that entry stays visible but cannot be
                    // clicked.
                    mLanguageTSMI.DropDownItems[0].Enabled = false;
                }
            }
            catch (Exception ex)
            {
                StudioMessageBox.Show(ServicesManager.Get<IApplicationController>().GetActiveForm(),
                    Melrovex.Globalization.LanguageResources.GetString("CannotLoadLanguageFiles"),
                    Melrovex.Globalization.LanguageResources.GetString("Error"),
                    System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error);
                // The error box comes first and the exception is logged afterwards; the install
                // itself continues with whatever items were added.
                EventLogger.Instance.WriteException(ex);
            }
        }

        /// <summary>
        /// Handles the Click event of the mLanguageTSMI.
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="e">The <see cref="System.EventArgs"/> instance containing the event data.</param>
        private void OnLanguageMenuItemClick(object sender, System.EventArgs e)
        {

            try
            {
                // The wait cursor is set before any work and reset in finally, so it comes back
                // even when a step throws.
                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor;

                // The clicked item's Tag holds the language key stored by the menu builders;
                // setting Language first means every later step already sees the new language.
                Melrovex.Globalization.LanguageResources.Language = (string)((ToolStripMenuItem)sender).Tag;

                // The wait message is shown before the studio is locked; afterwards UIHelper
                // refreshes this module's containers and ChangeLanguage is broadcast, so other
                // plugins retranslate against the language that is already set.
                ApplicationController.StatusMessage = string.Format("{0}...", Melrovex.Globalization.LanguageResources.GetString("PleaseWait"));
                // disable UI
                CommandManager.GetCommand("LockStudioSimple").Execute();

                // fill UI containers
                UIHelper.ProcessLanguageChanged();

                // notify plugins this will hepl to retranslate foreign plugin controls, localized resources
                CommandManager.GetCommand("ChangeLanguage").Execute();

            }
            catch (Exception ex)
            {
                // Failures are only logged, with no message box, and the finally block still
                // unlocks the studio and resets the cursor.
                EventLogger.Instance.WriteException(ex);
            }
            finally
            {
                // enable UI
                CommandManager.GetCommand("UnlockStudio").Execute();
                // Runs after UnlockStudio in the finally block, so the default cursor returns
                // after both success and a logged failure.
                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default;
            }
        }

        /// <summary>
        /// Answers a name clash raised by the main container: warns the user, offers the clashing
        /// element's name and description in the rename dialog, and reports the outcome only
        /// through e, as a new Name and Description on OK or as Canceled otherwise. The element
        /// itself is not renamed here.
        /// </summary>
        private void OnElementExists(object sender, ElementExistsEventArgs e)
        {
            Form form = ServicesManager.Get<IApplicationController>().GetActiveForm();

            // The whole handler moves to the active form's thread and Invoke waits for it, so e is
            // filled in before the raising thread continues.
            if (form.InvokeRequired)
            {
                object[] paramArray = { sender, e };
                form.Invoke(new DelegateElementExist(OnElementExists), paramArray);
                return;
            }

            StudioMessageBox.Show(form, string.Format("{0}.", Melrovex.Globalization.LanguageResources.GetString("ElementWithSpecifiedNameAlreadyExist")),
                   Melrovex.Globalization.LanguageResources.GetString("Error"), MessageBoxButtons.OK, MessageBoxIcon.Warning);


            // The dialog starts from the clashing element's current values; the name is editable
            // in every case, while description editability and the length limit come from the
            // proxy when one exists.
            string oldName = e.Element.Name;
            string oldDescription = e.Element.Description;
            bool canEditName = true;
            bool canEditDescripion = true;
            int maxNameLength = 0;

            // Elements without a registered proxy keep maxNameLength 0, which ShowRenameDialog
            // reads as no explicit limit, and an editable description.
            if (DataFacade.Proxies.Contains(e.Element))
            {
                IElementProxy proxy = DataFacade.Proxies[e.Element];
                maxNameLength = proxy.MaxNameLength;
                canEditDescripion = proxy.CanEditDescription;
            }

            // show the maintenance dialog
            bool isDataFile = e.Element is DataFile;
            string dataExtension = string.Empty;

            // Remembers the data file's extension so it can be restored after the rename. Example:
            // for relay.xyz dataExtension becomes .xyz (dot included); a name without an extension
            // switches isDataFile off, and no extension is added later.
            if (isDataFile)
            {
                // Path.GetExtension can throw on characters that are invalid in paths; any
                // exception here turns the extension correction off instead of failing the
                // handler.
                try
                {
                    dataExtension = Path.GetExtension(e.Element.Name);
                    if (!string.IsNullOrEmpty(dataExtension))
                    {
                        dataExtension = dataExtension.Trim();
                    }

                    if (string.IsNullOrEmpty(dataExtension))
                    {
                        isDataFile = false;
                    }
                }
                catch
                {
                    isDataFile = false;
                    dataExtension = string.Empty;
                }
            }

            // Blocks until the user closes the dialog, possibly after a cross-thread call into
            // ShowRenameDialog.
            ElementMaintainResult result = ShowRenameDialog(oldName, oldDescription, canEditName, canEditDescripion, maxNameLength);
            
            if (result.dialogResult == DialogResult.OK)
            {

                // Starting from the raw dialog text, which is neither trimmed nor length-checked
                // here.
                string newName = result.name;

                // correct file name
                if (isDataFile)
                {
                    // Example with dataExtension .xyz: typing relay2 gives relay2.xyz, typing
                    // relay2.XYZ keeps the typed casing, and typing relay2.abc gives
                    // relay2.abc.xyz because the extension is appended, not replaced.
                    string extension = string.Empty;

                    try
                    {
                        // An exception leaves extension empty, and the finally block turns a null
                        // result into the empty string, so the comparison below never sees null.
                        extension = Path.GetExtension(newName);
                    }
                    catch { }
                    finally
                    {
                        if (!string.IsNullOrEmpty(extension))
                        {
                            extension = extension.Trim();
                        }
                        else
                        {
                            extension = string.Empty;
                        }
                    }

                    // The comparison ignores case, so a change only in the extension's casing is
                    // accepted as typed.
                    if (!extension.Equals(dataExtension, StringComparison.OrdinalIgnoreCase))
                    {
                        newName = string.Format(System.Globalization.CultureInfo.InvariantCulture, "{0}{1}", newName, dataExtension);
                    }
                }

                // The answer is written only into the event args; whoever raised the event applies
                // it.
                e.Name = newName;
                e.Description = result.description;
            }
            else
            {
                // Every result other than OK, including closing the dialog, marks the clash as
                // canceled.
                e.Canceled = true;
            }
        }

        /// <summary>
        /// This method collects all device which are connected to studio depending on the selected element.
        /// "selectedElement" can be a node from our selected .mda(could also contain other elements below it e.g. device, station control etc.)
        /// </summary>
        /// <param name="listLoggedOnDevice"></param>
        /// <param name="selectedElement"></param>
        /// <returns></returns>
        private List<IDeviceProxy> GetListOfLoggedOnDevicesBelongingToSelectedElement(List<IDeviceProxy> listLoggedOnDevice, IElementProxy selectedElement)
        {
            // FindAll builds a new list in the order of the logged-on list; it is empty when no
            // logged-on device lies under the selected element.
            return listLoggedOnDevice.FindAll(FindLoggedOnDevices(selectedElement));
        }

        /// <summary>
        /// Returns a predicate closed over selectedElement that accepts a device proxy when it is
        /// logged on and its DataDevice serial equals the serial of any DataDevice found among the
        /// selected element's children.
        /// </summary>
        private Predicate<IDeviceProxy> FindLoggedOnDevices(IElementProxy selectedElement)
        {
            return
                delegate(IDeviceProxy _devProxy)
                {
                    bool result = false;
                    // The child devices are collected anew on each predicate call, so filtering n
                    // logged-on devices walks the element's tree n times.
                    var element = selectedElement.Data.GetAllChildrenByType<DataDevice>();
                    foreach (DataDevice _dd in element)
                    {
                        DataDevice _d = _devProxy.Data as DataDevice;
                        // The loop keeps running after a match; result only changes from false to
                        // true, so one matching serial is enough.
                        if (_dd.Serial == _d.Serial && _devProxy.IsLogOn)
                            result = true;
                    }
                    return result;
                };
        }

        /// <summary>
        /// Deletes one element: after the removal checks, a logged-on device or a node with
        /// logged-on devices underneath may first go through a log-off dialog, then
        /// DeleteElementWorker runs inside a progress dialog, and finally the connection manager's
        /// logged-on list is pruned.
        /// </summary>
        private void DeleteElement(IElementProxy proxy)
        {
            if (null == proxy)
            {
                return;
            }

            // Both the proxy flag and Tools.IsElementRemovable must allow removal; otherwise the
            // method ends without any message.
            if (!proxy.CanDelete || !Tools.IsElementRemovable(proxy.Data))
            {
                return;
            }

            IDeviceProxy device = proxy as IDeviceProxy;
            bool successfullyDeleted = false;

            // Stays null for device proxies and when nothing is logged on; it is only read once
            // successfullyDeleted is true, which in the node branch means it holds one or more
            // devices.
            List<IDeviceProxy> logOnDeviceList = null;

            if (null != device)
            {
                // A device that is not logged on skips every dialog and goes straight to the
                // worker.
                if (device.IsLogOn)
                {
                    // Only Courier and IEC 103 devices go through the log-off dialog. A logged-on
                    // device of any other type is deleted without it, and successfullyDeleted then
                    // stays false.
                    int protocolType = device.TypedData.ProtocolType;
                    if (protocolType == (int)ProtocolTypeEnum.Courier || protocolType == (int)ProtocolTypeEnum.IEC103)
                    {
                        using (DeleteLoggedOnDeviceDialog dialog = new DeleteLoggedOnDeviceDialog(DeviceConnectionManager, DataFacade, device))
                        {
                            // Cancel aborts the whole deletion before anything is removed; any
                            // other result goes on and marks the log-off as done.
                            if (dialog.ShowDialog() == DialogResult.Cancel)
                                return;
                            successfullyDeleted = true;
                        }
                    }
                }
            }
            else
            {
                // Evaluate selected node
                if (DeviceConnectionManager.LogOnDeviceList.Count > 0)
                {
                    // Both handlers that call this method pass DataFacade.SelectedElement, so the
                    // device lookup and the deletion refer to the same element.
                    logOnDeviceList = GetListOfLoggedOnDevicesBelongingToSelectedElement(DeviceConnectionManager.LogOnDeviceList, DataFacade.SelectedElement);

                    if (null != logOnDeviceList && logOnDeviceList.Count > 0)
                    {
                        // Cancel in the close-connection dialog abandons the deletion; other
                        // results continue with the worker and allow the list to be pruned
                        // afterwards.
                        if (ShowLogOffDialogCustomizedForNodeRemoval(logOnDeviceList) == DialogResult.Cancel)
                            return;
                        successfullyDeleted = true;
                    }
                }
            }

            // The worker outlives the progress dialog because its Succeeded and Canceled flags are
            // read after dlg.Start returns.
            using (DeleteElementWorker worker = new DeleteElementWorker(DataFacade, FilesManager, proxy))
            {
                // The progress dialog carries the delete confirmation text with Cancel and OK
                // choices, so the user confirms and watches the removal in one window.
                using (ProgressDialog dlg = ProgressDialog.Create(Melrovex.Globalization.LanguageResources.GetString("Delete"),
                    Melrovex.Globalization.LanguageResources.GetString("AreYouSureYouWantToDelete"),
                    BackgroundChoiceButtons.CancelOk, worker, true))
                {
                    dlg.Start();
                }

                // The logged-on list is pruned only when the worker succeeded, was not canceled,
                // and a log-off dialog was passed earlier.
                if (worker.Succeeded && !worker.Canceled && successfullyDeleted)
                {
                    // A device removes just itself, while a node removes every logged-on device
                    // matched beneath it.
                    if (null != device)
                        DeviceConnectionManager.LogOnDeviceList.Remove(device);
                    else
                        RemoveItemsFromLoggedOnDeviceList(logOnDeviceList);
                }
            }
        }

        /// <summary>
        /// Returns the trimmed extension, dot included, of a file proxy's element name, for example
        /// .xyz for relay.xyz; a null or non-file proxy, a name without an extension, or an
        /// exception from Path all give the empty string.
        /// </summary>
        private string GetDataFileExtension(IElementProxy proxy)
        {
            if (null == proxy)
            {
                return string.Empty;
            }

            IFileProxy fileProxy = proxy as IFileProxy;

            if (null != fileProxy)
            {
                try
                {
                    string ext = Path.GetExtension(fileProxy.Data.Name);

                    if (!string.IsNullOrEmpty(ext))
                    {
                        return ext.Trim();
                    }
                }
                catch
                { }
            }

            return string.Empty;
        }

        /// <summary>
        /// Fits a proposed name to the element: trims it, cuts the part before the extension to
        /// MaxNameLength and puts the old extension back. Example with limit 5 and old extension
        /// .xyz: " feeder1.abc " trims to feeder1.abc, feeder1 is cut to feede, and the result is
        /// feede.xyz.
        /// </summary>
        private string CorrectFileName(IElementProxy selection, string proposedFileName, string oldExtension)
        {
            // Null or empty input returns the empty string without any further checks.
            if (string.IsNullOrEmpty(proposedFileName))
            {
                return string.Empty;
            }

            string result = proposedFileName.Trim();
            string nameNoExt = string.Empty;
            string extension = string.Empty;

            // Each Path call has its own guard, so a failure empties only that part while the
            // other may still be set.
            try
            {
                nameNoExt = Path.GetFileNameWithoutExtension(result);
            }
            catch { }

            try
            {
                extension = Path.GetExtension(result);
            }
            catch { }

            // A MaxNameLength of zero or less means no limit; the cut applies to the name without
            // its extension, and the shortened name is rejoined with oldExtension, not the typed
            // one.
            if (nameNoExt.Length > selection.MaxNameLength && selection.MaxNameLength > 0)
            {
                nameNoExt = nameNoExt.Substring(0, selection.MaxNameLength);
                result = nameNoExt + oldExtension;
            }

            // Non-file elements pass an empty oldExtension and get the trimmed name back here; a
            // dot still counts as an extension for the length cut, so Bay.12 with limit 2 becomes
            // Ba.
            if (string.IsNullOrEmpty(oldExtension))
            {
                return result;
            }

            // Example with old .xyz: feeder.XYZ matches ignoring case and keeps the typed casing,
            // feeder becomes feeder.xyz, and feeder.abc becomes feeder.xyz, since the extension is
            // replaced here rather than appended as in OnElementExists.
            if (!extension.Equals(oldExtension, StringComparison.OrdinalIgnoreCase))
            {
                result = nameNoExt + oldExtension;
            }

            return result;
        }

        /// <summary>
        /// check whether an element already exist in the tree with given name.
        /// </summary>
        /// <param name="element"></param>
        /// <param name="newName"></param>
        /// <returns></returns>
        private bool CheckIfElementWithNameExists(IElement element, string newName)
        {
            // Checks every sibling under the same parent except the element itself, ignoring case,
            // so changing A to a alone is not a clash; the element must have a parent.
            int numberOfElementsFound = 0;
            foreach (IElement elem in element.Parent.Elements)
            {
                if (!ReferenceEquals(elem, element) && elem.Name.Equals(newName, StringComparison.OrdinalIgnoreCase))
                {
                    numberOfElementsFound++;
                }
            }

            // A free name returns false without a message; any number of duplicates produces one
            // error box and true.
            if (numberOfElementsFound == 0) return false;

            StringBuilder sb = new StringBuilder();
            sb.AppendFormat("{0}. ", Melrovex.Globalization.LanguageResources.GetString("CannotChangeName"));
            sb.AppendFormat("{0}. ", Melrovex.Globalization.LanguageResources.GetString("ElementWithSpecifiedNameAlreadyExist"));


            StudioMessageBox.Show(ServicesManager.Get<IApplicationController>().GetActiveForm(), sb.ToString(),
                Melrovex.Globalization.LanguageResources.GetString("Error"),
                System.Windows.Forms.MessageBoxButtons.OK,
                MessageBoxIcon.Error);
            return true;
        }

        /// <summary>
        /// Renames the files that belong to a data file from the clone's full path to the element's
        /// new one; other element types are ignored. The clone has to hold the state before the
        /// rename, which UpdateNode provides by cloning first.
        /// </summary>
        private void UpdateRelateFiles(IElement clone, IElement element)
        {
            DataFile dataFile = element as DataFile;
            if (null == dataFile)
            {
                return;
            }

            string fromFullPath = FileUtilities.GetFullPath(clone);
            string toFullPath = FileUtilities.GetFullPath(element);

            FilesManager.RenameRelatedFiles(fromFullPath, toFullPath, dataFile.ProtocolType);
        }

        /// <summary>
        /// Renames a storage on disk after checking the resulting path lengths. A null proxy
        /// returns true, an empty name returns false, and a name equal to the old one ignoring case
        /// returns true without touching the disk.
        /// </summary>
        private bool UpdateStorage(StorageProxy proxy, string name)
        {
            if (null == proxy)
            {
                return true;
            }

            if (string.IsNullOrEmpty(name))
            {
                return false;
            }

            string oldName = proxy.Data.Name;
            string oldPath = proxy.TypedData.Path;

            if (name.Equals(oldName, StringComparison.OrdinalIgnoreCase))
            {
                return true;
            }

            bool result = false;
            DataStorage storage = proxy.TypedData;

            // The related path is built from the storage path as the file name without extension
            // plus an underscore plus the extension without its dot. Example: C:\Sys\Plant.mda
            // gives C:\Sys\Plant_mda, and the name North gives C:\Sys\North_mda.
            String path = Path.GetDirectoryName(storage.Path);
            String file = Path.GetFileName(storage.Path);
            String ext = Path.GetExtension(storage.Path).Substring(1);

            string filePath = Path.Combine(path, Path.GetFileNameWithoutExtension(file) + "_" + ext);

            string newFilePath = Path.Combine(path, name + "_" + ext);

            // fullNewPath is the length of maxFolderPath with the length of filePath replaced by
            // that of newFilePath, which holds when maxFolderPath starts with filePath. Example:
            // lengths 120, 20 and 25 give 120 - 20 + 25 = 125.
            string maxFolderPath = FileUtilities.GetMaxPath(filePath);

            int fullNewPath = maxFolderPath.Length - filePath.Length + newFilePath.Length;

            // Three cases are rejected with the same message: a file result over MAX_FILE_PATH, a
            // directory result over MAX_DIR_PATH, or a file result whose length without its final
            // file name still exceeds MAX_DIR_PATH; in each of them nothing is renamed and false
            // is returned.
            if (fullNewPath > FileUtilities.MAX_FILE_PATH && !FileUtilities.isDir(maxFolderPath))
            {
                StudioMessageBox.Show(ServicesManager.Get<IApplicationController>().GetActiveForm(),
                    Melrovex.Globalization.LanguageResources.GetString("CannotChangeName") + ". " + Melrovex.Globalization.LanguageResources.GetString("PathIsTooLong"),
                    Melrovex.Globalization.LanguageResources.GetString("Error"),
                    MessageBoxButtons.OK,
                    MessageBoxIcon.Error);
            }
            else
                if (fullNewPath > FileUtilities.MAX_DIR_PATH && FileUtilities.isDir(maxFolderPath) ||
                !FileUtilities.isDir(maxFolderPath) && fullNewPath - Path.GetFileName(maxFolderPath).Length > FileUtilities.MAX_DIR_PATH)
                {
                    StudioMessageBox.Show(ServicesManager.Get<IApplicationController>().GetActiveForm(),
                        Melrovex.Globalization.LanguageResources.GetString("CannotChangeName") + ". " + Melrovex.Globalization.LanguageResources.GetString("PathIsTooLong"),
                        Melrovex.Globalization.LanguageResources.GetString("Error"),
                        MessageBoxButtons.OK,
                        MessageBoxIcon.Error);
                }
                else
                {
                    // The rename is bracketed by the unload and load commands, and the load runs
                    // on both outcomes, so a failed rename still reloads the storage.
                    CommandManager.GetCommand("NodeUnloadStorage").Execute();

                    // A false result here is reported as a rename error, with a hint that related
                    // files may be open in external editors.
                    result = DataFacade.MainContainer.RenameStorage(storage, name);

                    if (!result)
                    {
                        string errorMessage = Melrovex.Globalization.LanguageResources.GetString("ErrorDuringRenamingTheStorage") + "." + " " +
                            Melrovex.Globalization.LanguageResources.GetString("RelatedFilesMayBeOpenedInExternalEditors") + ".";

                        StudioMessageBox.Show(ServicesManager.Get<IApplicationController>().GetActiveForm(), errorMessage,
                            Melrovex.Globalization.LanguageResources.GetString("Error"),
                            MessageBoxButtons.OK, MessageBoxIcon.Error);
                    }
                    else
                    {
                        // Only a successful rename drops the old path, captured before the rename,
                        // from the recently used systems list.
                        MRUSystems.Instance.Remove(oldPath);
                    }

                    CommandManager.GetCommand("NodeLoadStorage").Execute();

                    // Runs after the reload on both outcomes, letting the connection manager map
                    // its listed devices to the reloaded system.
                    DeviceConnectionManager.MapListedDevicesAfterSystemRename();
                }
            // True only when RenameStorage succeeded; both path-length rejections return false.
            return result;
        }

        /// <summary>
        /// Checks the name of the element.
        /// </summary>
        /// <param name="selection">The selection.</param>
        /// <param name="elementName">Name of the element.</param>
        /// <returns></returns>
        private bool CheckElementName(IElementProxy selection, string elementName)
        {
            // Connection names are free, no need to be checked here.
            if (selection is IConnectionProxy)
            {
                // Connection proxies skip the name rules entirely and return true.
                return true;
            }

            // An empty or null message means the name passed TextTools.CheckElementName; any text
            // is shown to the user unchanged.
            string message = TextTools.CheckElementName(elementName);

            if (string.IsNullOrEmpty(message))
            {
                return true;
            }

            StudioMessageBox.Show(ServicesManager.Get<IApplicationController>().GetActiveForm(), message,
                Melrovex.Globalization.LanguageResources.GetString("Error"),
                MessageBoxButtons.OK, MessageBoxIcon.Error);

            // False tells UpdateNode to stop before anything is cloned or changed.
            return false;
        }

        /// <summary>
        /// Updates the node.
        /// </summary>
        /// <param name="selection">The selection.</param>
        /// <param name="elementName">Name of the element.</param>
        /// <param name="elementDescription">The element description.</param>
        public void UpdateNode(IElementProxy selection, string elementName, string elementDescription)
        {
            // A null selection is ignored without a message.
            if (null == selection)
            {
                return;
            }

            // The name rules run first, so an invalid name leaves the element untouched.
            if (!CheckElementName(selection, elementName))
            {
                return;
            }

            // The clone is the before-image used by MainContainer.Update, by the related-file
            // rename and for rollback when persisting fails; it must be taken before Name or
            // Description is assigned.
            IElement clone = selection.Data.Clone() as IElement;
            IElement element = selection.Data;

            // The open-file check runs only when the name changes, so a description-only edit is
            // allowed while files are open.
            if (element.Name != elementName)
            {
                if (!CheckOpenedFiles(selection))
                {
                    return;
                }
            }

            // cancel if the element is not editable
            if (!Tools.IsElementEditable(element))
            {
                // Elements that Tools.IsElementEditable rejects end here silently, after the
                // open-file check may already have shown a message.
                return;
            }

            // correctedFileName is used for the duplicate check and as the stored name, but the
            // storage branch compares the raw elementName to decide whether a disk rename is
            // needed.
            string dataExtension = GetDataFileExtension(selection);
            string correctedFileName = CorrectFileName(selection, elementName, dataExtension);

            // Duplicates are checked against the corrected name, so feeder typed for a .xyz file
            // is compared as feeder.xyz.
            if (CheckIfElementWithNameExists(element, correctedFileName))
            {
                return;
            }

            // Both are set only for storages and drive the recently used list update after
            // persisting.
            bool descriptionChanged = false;
            StorageProxy proxy = null;

            // update name and description
            if (selection is StorageProxy)
            {
                // Storages take their own branch because their name is also a file on disk, which
                // UpdateStorage renames before the element changes.
                proxy = selection as StorageProxy;

                // The comparison is ordinal and case-sensitive: a case-only change still calls
                // UpdateStorage, which returns true without touching the disk, and then the new
                // casing is stored.
                if (!string.Equals(element.Name, elementName))
                {
                    // A failed or rejected disk rename stops here before the element changes;
                    // UpdateStorage has already shown the reason.
                    if (!UpdateStorage(proxy, correctedFileName))
                    {
                        return;
                    }

                    element.Name = correctedFileName;
                }

                // Null and empty count as equal, so clearing an absent description is no change; a
                // storage description is stored without trimming.
                if (!string.Equals(element.Description ?? string.Empty, elementDescription ?? string.Empty))
                {
                    descriptionChanged = true;
                    element.Description = elementDescription;
                }

            }
            else
            {
                // Other elements take the corrected name and a trimmed description, with null
                // turned into the empty string.
                element.Name = correctedFileName;
                element.Description = elementDescription == null ? string.Empty : elementDescription.Trim();
            }

            // persist changes and notify observers
            try
            {
                // Update receives the before and after states; if it or the related-file rename
                // throws, the catch blocks restore name and description from the clone.
                DataFacade.MainContainer.Update(clone, element);


                UpdateRelateFiles(clone, element);

                // Only storages whose description changed touch the recently used list; when no
                // entry exists for the storage path, nothing is updated.
                if (descriptionChanged)
                {
                    // update mrusystems list
                    MRUData mruData = MRUSystems.Instance.Search(proxy.TypedData.Path);

                    if (null != mruData)
                    {
                        // last used date
                        mruData.Date = DateTime.Now;

                        // description
                        mruData.Comment = proxy.Description;

                        // fix missing values
                        mruData.FilePresentOnDisk = proxy.FileExistOnDisk;
                        // Besides date and comment, these fields are copied from the proxy's
                        // current state, so the entry matches the system as it is now.
                        mruData.AccessControlEnabled = proxy.AccessControlEnabled;
                        mruData.SystemName = proxy.Name;
                        mruData.Version = proxy.MinimumVersion;
                        mruData.CreationDate = proxy.CreationDateTime;

                        // save
                        MRUSystems.Instance.Update(mruData);
                    }
                }
            }
            catch (DestinationPathIsTooLong ex)
            {
                // Path-too-long failures get their own message; name and description are rolled
                // back the same way as for other errors.
                EventLogger.Instance.WriteException(ex);

                element.Name = clone.Name;
                element.Description = clone.Description;

                StudioMessageBox.Show(ServicesManager.Get<IApplicationController>().GetActiveForm(),
                    Melrovex.Globalization.LanguageResources.GetString("CannotChangeName") + ". " + Melrovex.Globalization.LanguageResources.GetString("PathIsTooLong"),
                    Melrovex.Globalization.LanguageResources.GetString("Error"),
                    MessageBoxButtons.OK,
                    MessageBoxIcon.Error);
            }
            catch (Exception ex)
            {
                // Any other failure is logged and rolled back, and the message points to related
                // files that may be open elsewhere.
                EventLogger.Instance.WriteException(ex);

                element.Name = clone.Name;
                element.Description = clone.Description;

                StudioMessageBox.Show(ServicesManager.Get<IApplicationController>().GetActiveForm(),
                    Melrovex.Globalization.LanguageResources.GetString("CannotChangeName") + ". " + Melrovex.Globalization.LanguageResources.GetString("RelatedFilesMayBeOpenedInExternalEditors") + ".",
                    Melrovex.Globalization.LanguageResources.GetString("Error"),
                    MessageBoxButtons.OK,
                    MessageBoxIcon.Error);
            }
        }

        /// <summary>
        /// Called when [node remove].
        /// </summary>
        /// <param name="sender">The sender.</param>
        /// <param name="e">The <see cref="System.EventArgs"/> instance containing the event data.</param>
        [CommandHandler("NodeRemove")]
        public void OnNodeRemove(object sender, EventArgs e)
        {
            // Nothing selected means nothing to remove.
            IElementProxy selection = DataFacade.SelectedElement;

            if (null == selection)
            {
                return;
            }

            // Storages are excluded from this command; every other selection takes the same
            // DeleteElement path as NodeDelete.
            if (!(selection is StorageProxy))
            {
                DeleteElement(selection);
            }
        }

        /// <summary>
        /// Collects the names of the direct children of el except those equal to elementName,
        /// compared ordinally and case-sensitively. Passing string.Empty keeps every name; passing
        /// the element's own name drops it and any sibling spelled exactly the same.
        /// </summary>
        private List<string> getListOfElementNames(IElement el, string elementName)
        {
            List<string> result = new List<string>();

            foreach (IElement elem in el.Elements)
            {
                if (!elem.Name.Equals(elementName))
                    result.Add(elem.Name);
            }
            return result;
        }

        /// <summary>
        /// Called when [node add sub station].
        /// </summary>
        /// <param name="sender">The sender.</param>
        /// <param name="e">The <see cref="System.EventArgs"/> instance containing the event data.</param>
        [CommandHandler("NodeAddSubstation")]
        public void OnNodeAddSubStation(object sender, EventArgs e)
        {
            // The title and the label ending in three dots are built from language resources in
            // the current culture.
            string title = Melrovex.Globalization.LanguageResources.GetString("NewSubstation");
            string label = string.Format(Melrovex.Globalization.LanguageResources.CultureInformation, "{0}...", Melrovex.Globalization.LanguageResources.GetString("CreateNewSubstation"));

            using (ElementMaintainDialog dlg = new ElementMaintainDialog(title, label))
            {
                // New tree nodes are limited to TREE_ELEMENT_NAME_SIZE characters.
                dlg.MaxNameLength = ElementMaintainDialog.TREE_ELEMENT_NAME_SIZE;

                #region Check for Duplicate Names
                // Existing child names go to the dialog only when a storage is selected and
                // already has children, so the dialog can refuse duplicates.
                StorageProxy proxy = DataFacade.SelectedElement as StorageProxy;
                if (null != proxy && proxy.Data.Elements.Count != 0)
                {
                    dlg.AlreadyUsedNames = getListOfElementNames(proxy.Data, string.Empty);
                }
                #endregion

                if (dlg.ShowDialog() == DialogResult.OK)
                {
                    // The selection is read again only when it was not a storage before the
                    // dialog, so a storage selected meanwhile still becomes the parent; otherwise
                    // nothing is created.
                    if (null == proxy)
                    {
                        proxy = DataFacade.SelectedElement as StorageProxy;
                    }

                    if (null != proxy)
                    {
                        try
                        {
                            // The substation is built with its parent set and then inserted under
                            // it; only the path-too-long failure is caught and shown here.
                            DataSubStation subStation = new DataSubStation(-1, dlg.ElementName, dlg.ElementDescription, proxy.Data);
                            DataFacade.MainContainer.Insert(subStation, proxy.Data);
                        }
                        catch (DestinationPathIsTooLong ex)
                        {
                            EventLogger.Instance.WriteException(ex);

                            StudioMessageBox.Show(ServicesManager.Get<IApplicationController>().GetActiveForm(),
                                Melrovex.Globalization.LanguageResources.GetString("CannotCreateNewElement") + " " + Melrovex.Globalization.LanguageResources.GetString("PathIsTooLong"),
                                Melrovex.Globalization.LanguageResources.GetString("Error"),
                                MessageBoxButtons.OK,
                                MessageBoxIcon.Error);
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Called when [node add voltage level].
        /// </summary>
        /// <param name="sender">The sender.</param>
        /// <param name="e">The <see cref="System.EventArgs"/> instance containing the event data.</param>
        [CommandHandler("NodeAddVoltageLevel")]
        public void OnNodeAddVoltageLevel(object sender, EventArgs e)
        {
            string title = Melrovex.Globalization.LanguageResources.GetString("NewVoltageLevel");
            string label = string.Format(Melrovex.Globalization.LanguageResources.CultureInformation, "{0}...", Melrovex.Globalization.LanguageResources.GetString("CreateNewVoltageLevel"));

            using (ElementMaintainDialog dlg = new ElementMaintainDialog(title, label))
            {
                dlg.MaxNameLength = ElementMaintainDialog.TREE_ELEMENT_NAME_SIZE;
                #region Check for Duplicate Names
                // Same flow as adding a substation, but the parent has to be a selected
                // substation.
                SubStationProxy proxy = DataFacade.SelectedElement as SubStationProxy;
                if (null != proxy && proxy.Data.Elements.Count != 0)
                {
                    dlg.AlreadyUsedNames = getListOfElementNames(proxy.Data, string.Empty);
                }
                #endregion

                if (dlg.ShowDialog() == DialogResult.OK)
                {
                    if (null == proxy)
                    {
                        proxy = DataFacade.SelectedElement as SubStationProxy;
                    }

                    if (null != proxy)
                    {
                        try
                        {
                            // The voltage level is constructed with the substation's data as
                            // parent and inserted under the same element.
                            DataVoltageLevel voltageLevel = new DataVoltageLevel(-1, dlg.ElementName, dlg.ElementDescription, proxy.Data);
                            DataFacade.MainContainer.Insert(voltageLevel, proxy.Data);
                        }
                        catch (DestinationPathIsTooLong ex)
                        {
                            EventLogger.Instance.WriteException(ex);

                            StudioMessageBox.Show(ServicesManager.Get<IApplicationController>().GetActiveForm(),
                                Melrovex.Globalization.LanguageResources.GetString("CannotCreateNewElement") + " " + Melrovex.Globalization.LanguageResources.GetString("PathIsTooLong"),
                                Melrovex.Globalization.LanguageResources.GetString("Error"),
                                MessageBoxButtons.OK,
                                MessageBoxIcon.Error);
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Called when [node add bay].
        /// </summary>
        /// <param name="sender">The sender.</param>
        /// <param name="e">The <see cref="System.EventArgs"/> instance containing the event data.</param>
        [CommandHandler("NodeAddBay")]
        public void OnNodeAddBay(object sender, EventArgs e)
        {
            string title = Melrovex.Globalization.LanguageResources.GetString("NewBay");
            string label = string.Format(Melrovex.Globalization.LanguageResources.CultureInformation, "{0}...", Melrovex.Globalization.LanguageResources.GetString("CreateNewBay"));

            using (ElementMaintainDialog dlg = new ElementMaintainDialog(title, label))
            {
                dlg.MaxNameLength = ElementMaintainDialog.TREE_ELEMENT_NAME_SIZE;
                #region Check for Duplicate Names
                // Same flow again, with a selected voltage level as the only accepted parent.
                VoltageLevelProxy proxy = DataFacade.SelectedElement as VoltageLevelProxy;
                if (null != proxy && proxy.Data.Elements.Count != 0)
                {
                    dlg.AlreadyUsedNames = getListOfElementNames(proxy.Data, string.Empty);
                }
                #endregion

                if (dlg.ShowDialog() == DialogResult.OK)
                {
                    if (null == proxy)
                    {
                        proxy = DataFacade.SelectedElement as VoltageLevelProxy;
                    }

                    if (null != proxy)
                    {
                        try
                        {
                            // The bay is constructed with the voltage level as parent and inserted
                            // under it; other exceptions than a too-long path are not caught.
                            DataBay newBay = new DataBay(-1, dlg.ElementName, dlg.ElementDescription, proxy.Data);
                            DataFacade.MainContainer.Insert(newBay, proxy.Data);
                        }
                        catch (DestinationPathIsTooLong ex)
                        {
                            EventLogger.Instance.WriteException(ex);

                            StudioMessageBox.Show(ServicesManager.Get<IApplicationController>().GetActiveForm(),
                                Melrovex.Globalization.LanguageResources.GetString("CannotCreateNewElement") + " " + Melrovex.Globalization.LanguageResources.GetString("PathIsTooLong"),
                                Melrovex.Globalization.LanguageResources.GetString("Error"),
                                MessageBoxButtons.OK,
                                MessageBoxIcon.Error);
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Called when [node add user data folder].
        /// </summary>
        /// <param name="sender">The sender.</param>
        /// <param name="e">The <see cref="System.EventArgs"/> instance containing the event data.</param>
        [CommandHandler("NodeAddUserDataFolder")]
        public void OnNodeAddUserDataFolder(object sender, EventArgs e)
        {
            string title = Melrovex.Globalization.LanguageResources.GetString("AddNewUserDataFolder");
            string label = string.Format(Melrovex.Globalization.LanguageResources.CultureInformation, "{0}...", Melrovex.Globalization.LanguageResources.GetString("CreateNewUserDataFolder"));

            using (ElementMaintainDialog dlg = new ElementMaintainDialog(title, label))
            {
                dlg.MaxNameLength = ElementMaintainDialog.TREE_ELEMENT_NAME_SIZE;
                #region Check for Duplicate Names
                // Any selected element can receive a user data folder, so the selection is not
                // filtered by type here.
                IElementProxy proxy = DataFacade.SelectedElement;
                if (null != proxy && proxy.Data.Elements.Count != 0)
                {
                    dlg.AlreadyUsedNames = getListOfElementNames(proxy.Data, string.Empty);
                }
                #endregion

                if (dlg.ShowDialog() == DialogResult.OK)
                {
                    if (null == proxy)
                    {
                        proxy = DataFacade.SelectedElement;
                    }

                    if (null != proxy)
                    {
                        try
                        {
                            // The new folder uses the entered name both as its element name and,
                            // via FolderName, as its folder name, with the fixed *.* filter and
                            // the localized user data folder text.
                            DataFileFolder folder = new DataFileFolder(-1, (int)FileFolderEnum.UserDataFolder, dlg.ElementName,
                                Melrovex.Globalization.LanguageResources.GetString("UserDataFolder"), dlg.ElementDescription, "*.*", proxy.Data);
                            folder.FolderName = dlg.ElementName;
                            // For a device the folder goes into its first child element instead of
                            // the device itself, which requires the device to have one or more
                            // children.
                            if (proxy.Data is DataDevice)
                            {
                                DataFacade.MainContainer.Insert(folder, proxy.Data.Elements[0]);
                            }
                            else
                                DataFacade.MainContainer.Insert(folder, proxy.Data);
                        }
                        catch (DestinationPathIsTooLong ex)
                        {
                            EventLogger.Instance.WriteException(ex);

                            StudioMessageBox.Show(ServicesManager.Get<IApplicationController>().GetActiveForm(),
                                Melrovex.Globalization.LanguageResources.GetString("CannotCreateNewElement") + " " + Melrovex.Globalization.LanguageResources.GetString("PathIsTooLong"),
                                Melrovex.Globalization.LanguageResources.GetString("Error"),
                                MessageBoxButtons.OK,
                                MessageBoxIcon.Error);
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Called when [node modify].
        /// </summary>
        /// <param name="sender">The sender.</param>
        /// <param name="e">The <see cref="System.EventArgs"/> instance containing the event data.</param>
        [CommandHandler("NodeModify")]
        public void OnNodeModify(object sender, EventArgs e)
        {
            // Nothing selected means nothing to edit.
            IElementProxy proxy = DataFacade.SelectedElement;

            if (null == proxy)
            {
                return;
            }

            // Editing is refused up front while the element or a file under it is open; UpdateNode
            // repeats the check only when the name changes.
            if (!CheckOpenedFiles(proxy))
            {
                return;
            }

            // show dialog to change the node
            using (ElementMaintainDialog dlg = new ElementMaintainDialog(string.Format("{0}...", Melrovex.Globalization.LanguageResources.GetString("Editing"))))
            {
                // The dialog mirrors the proxy: whether name and description may be edited, their
                // current values and the name length limit.
                dlg.ElementNameEditable = proxy.CanEditName;
                dlg.ElementName = proxy.Name;

                dlg.ElementDescriptionEditable = proxy.CanEditDescription;
                dlg.ElementDescription = proxy.Description;

                dlg.MaxNameLength = proxy.MaxNameLength;
                #region Check for Duplicate Names
                // Sibling names, except the element's current name, go to the dialog so it can
                // flag duplicates; an element without parent or siblings skips this.
                IElement element = proxy.Data;
                if (null != element && null != element.Parent && null != element.Parent.Elements && element.Parent.Elements.Count != 0)
                {
                    dlg.AlreadyUsedNames = getListOfElementNames(element.Parent, element.Name);
                }
                #endregion

                // Any result other than OK leaves the element unchanged.
                if (dlg.ShowDialog(ServicesManager.Get<IApplicationController>().GetActiveForm()) != DialogResult.OK)
                {
                    return;
                }
                // UpdateNode validates, corrects and persists the entered values, showing its own
                // errors.
                UpdateNode(proxy, dlg.ElementName, dlg.ElementDescription);
            }
        }

        /// <summary>
        /// Called when [node delete].
        /// </summary>
        /// <param name="sender">The sender.</param>
        /// <param name="e">The <see cref="System.EventArgs"/> instance containing the event data.</param>
        [CommandHandler("NodeDelete")]
        public void OnNodeDelete(object sender, EventArgs e)
        {
            // Unlike NodeRemove, this command passes storages too, leaving CanDelete and
            // IsElementRemovable to decide.
            if (null != DataFacade)
            {
                DeleteElement(DataFacade.SelectedElement);
            }
        }

        /// <summary>
        /// This method is customized for deleting a node from .mda-file
        /// </summary>
        /// <param name="logOnDeviceList"></param>
        private DialogResult ShowLogOffDialogCustomizedForNodeRemoval(List<IDeviceProxy> logOnDeviceList)
        {
            // The dialog is disposed when the using block ends, after the presenter has returned
            // its result.
            using (CloseConnectionDialog _mCloseDevDlg = new CloseConnectionDialog())
            {
                // The close-studio choice is hidden before the presenter starts; Start gets the
                // devices found under the node, and its DialogResult is returned unchanged, with
                // Cancel stopping DeleteElement.
                _mCloseDevDlg.ShowCloseStudioButton = false;
                return new CloseConnectionDialogPresenter(_mCloseDevDlg, DeviceConnectionManager, DataFacade).Start(logOnDeviceList);
            }

        }

        private void RemoveItemsFromLoggedOnDeviceList(List<IDeviceProxy> itemsToRemove)
        {
            // Each device is removed only while it is still in the manager's list, so entries that
            // are already gone are skipped quietly.
            foreach (var item in itemsToRemove)
            {
                if (DeviceConnectionManager.LogOnDeviceList.Contains(item))
                {
                    DeviceConnectionManager.LogOnDeviceList.Remove(item);
                }
            }
        }
        #endregion
    }
}
