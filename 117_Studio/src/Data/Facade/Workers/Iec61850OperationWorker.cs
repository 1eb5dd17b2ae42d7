/*
 * Runs IEC 61850 SCL file work on a background operation, choosing the job from the Task property
 * that the caller sets before starting the worker. OnDoWork dispatches to one task method:
 * validate the file against the schema, load it and collect the IEDs that can be imported,
 * classify IEDs against the devices already in the project, or import the checked IEDs as new
 * devices with an .mcl or .cid file. The load step fills mAllSclIeds and mSclFileWrapperId, which
 * classification and import later read, so LoadFile has to run before the other tasks. Dialogs
 * raised from the worker thread are marshalled onto the active form with Invoke.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using System.Collections.ObjectModel;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using Studio.Data.Driver;
using Studio.Data.Driver.File;
using Studio.Data.Driver.Iec61850;
using Studio.Data.Facade;
using Studio.Data.Library;
using Studio.Data.Library.Device;
using Studio.Data.Model;
using Studio.Data.Model.Configuration;
using Studio.Iec61850Bridge.Interface;
using Studio.Infrastructure;
using Studio.MsgBox;

using LanguageResources = Melrovex.Globalization.LanguageResources;
using Settings = Studio.Settings.Properties.Settings;

namespace Studio.Data.Facade.Workers
{
	/// <summary>
	/// Holds one SCL file through a lazily created wrapper and keeps the collected IEDs across
	/// runs, so one instance serves a sequence of tasks. Per-run results go back through Succeeded,
	/// HasWarnings and the Status set on completion.
	/// </summary>
	[GuidAttribute("EAD29CA8-12BF-47BE-887F-E04CF98F967D")]

    public class Iec61850OperationWorker : BackgroundOperation
    {
        #region Public Member Definitions

        /// <summary>
        /// Open/Import Dialog Tasks
        /// </summary>
        /// <remarks><para><b>History:</b></para>
        /// <list type="table">
        ///     <listheader>
        ///         <term>Version</term>
        ///         <description>Changes</description>
        ///     </listheader>
        ///     <item>
        ///         <term>1.0.0</term>
        ///         <description>Initial version</description>
        ///     </item>
        /// </list></remarks>
        public enum WorkerTasks
        {
            /// <summary>
            /// None
            /// </summary>
            None,
            /// <summary>
            /// Validate the file
            /// </summary>
            ValidateFile,
            /// <summary>
            /// Load in memory the scl file selected
            /// </summary>
            LoadFile,
            /// <summary>
            /// Close the scl file
            /// </summary>
            CloseFile,
            /// <summary>
            /// Validate if a single IED is in the project
            /// </summary>
            ValidateIED,
            /// <summary>
            /// Validate what IEDs are in the project
            /// </summary>
            ValidateIEDs,
            /// <summary>
            /// Import the check IEDs
            /// </summary>
            ImportIEDs
        }
        #endregion

        #region Private Member Definitions

        /// <summary>
        /// The data facade
        /// </summary>
        private IDataFacade mDataFacade = null;

        /// <summary>
        /// The scl file path
        /// </summary>
        private string mSclFilePath = null;

        /// <summary>
        /// The scl file wrapper
        /// </summary>
        private AIec61850SclFile mSclFileWrapper = null;

        /// <summary>
        /// The scl file wrapper id
        /// </summary>
        private string mSclFileWrapperId = null;

        /// <summary>
        /// The list of all scl ieds that is possible to import
        /// </summary>
        private List<ISclIed> mAllSclIeds = null;
        
        #endregion

		#region Public Member Definitions

        /// <summary>
        /// Matches ShowMessage, so Control.Invoke can run that method on the UI thread. The
        /// object[] passed with it must list its arguments in this exact order and with these
        /// types.
        /// </summary>
        private delegate DialogResult ShowMessageDelegate(IWin32Window owner, string caption, string text, MessageBoxButtons buttons, MessageBoxIcon icon);
        /// <summary>
        /// Matches ShowMessageWithCheckBox for the same Invoke marshalling. The eight arguments in
        /// the object[] must line up with these parameters one for one.
        /// </summary>
        private delegate DialogResult ShowMessageWithCheckBoxDelegate(IWin32Window owner, string caption, string text, MessageBoxButtons buttons, MessageBoxIcon icon, string checkBoxText, bool checkBoxState, bool checkBoxFinalState);
			
        /// <summary>
        /// Gets/Sets the Task that the worker must do
        /// </summary>
        public WorkerTasks Task { get; set; }

        /// <summary>
        /// return the list of IEd in read only mode
        /// 
        /// the caller will not be able to modify the list
        /// </summary>
        [CLSCompliant(false)]
        public ReadOnlyCollection<ISclIed> AllSclIeds
        {
            // Wraps the live list, so IEDs that TaskLoadFile adds later show up through an
            // existing view. The constructor creates the list, so this never returns null, and
            // each call makes a new wrapper.
            get { return mAllSclIeds.AsReadOnly(); }
        }

        /// <summary>
        /// Gets/Sets the selected scl ids
        /// </summary>
        [CLSCompliant(false)]
        public ReadOnlyCollection<ISclIed> SelectedSclIeds { get; set; }

        /// <summary>
        /// Gets/Sets the checked scl ids
        /// </summary>
        [CLSCompliant(false)]
        public ReadOnlyCollection<ISclIed> CheckedSclIeds { get; set; }

        /// <summary>
        /// Gets a reference to the scl file wrapper
        /// </summary>
        public AIec61850SclFile SclFileWrapper
        {
            // Created on first access from mSclFilePath, which is split into a folder and a file
            // name. For example, "proj\station.scd" gives FilePath "proj" and FileName
            // "station.scd".
            get
            {
                // Once created, the same wrapper instance is returned until the worker goes away.
                // TaskCloseFile disposes it but leaves this field set.
                if (mSclFileWrapper == null)
                {
                    // create a new wrapper for the given scl file
				    mSclFileWrapper = new AIec61850SclFile();
                    mSclFileWrapper.FilePath = Path.GetDirectoryName(mSclFilePath);
				    mSclFileWrapper.FileName = Path.GetFileName(mSclFilePath);
                }
                return mSclFileWrapper;
            }
        }
        #endregion


		#region Private Member Definitions

        /// <summary>
        /// Reset at the start of each OnDoWork. It is set when an import of several checked IEDs
        /// skips one of them, and OnRunWorkerCompleted turns it into a Warning status.
        /// </summary>
        protected bool HasWarnings { get; private set; }
			
        #endregion

        #region Constructors & Destructors

        /// <summary>
        /// Ctor
        /// </summary>
        /// <param name="dataFacade">The facade</param>
        /// <param name="sclFilePath">The scl file path to wirk with</param>
        public Iec61850OperationWorker(IDataFacade dataFacade, string sclFilePath)
        {
            // Stored for every later task: the facade gives access to the project tree, the
            // proxies and the drivers.
            mDataFacade = dataFacade;
            mSclFilePath = sclFilePath;

            // With Task left at None, OnDoWork matches no case and only resets the flags.
            Task = WorkerTasks.None;

            // Starts empty, so AllSclIeds is usable, with no entries, before any LoadFile run.
            mAllSclIeds = new List<ISclIed>();
        }


        #endregion

        #region Protected Member Definitions

        /// <summary>
        /// Send operation to background worker.
        /// </summary>
        /// <remarks>
        /// Here are all the calls to methods to run into the background and not in the GUI thread
        /// </remarks>
        /// <param name="e">Reference of DoWorkEventArgs instance</param>
        protected override void OnDoWork(DoWorkEventArgs e)
        {
            base.OnDoWork(e);

            try
            {
                // Clears the previous run's outcome so that a reused worker does not report stale
                // results. HasWarnings is cleared alongside it for the same reason.
                base.InitCanceledAndSucceededFlags();
                HasWarnings = false;

                switch (Task)
                {
                    case WorkerTasks.ValidateFile:
                        TaskValidateFile();
                        break;

                    // Loading also classifies every collected IED, but only when the load
                    // succeeded, because classification needs the file id read during the load.
                    case WorkerTasks.LoadFile:
                        TaskLoadFile();

                        if (Succeeded)
                        {
                            TaskValidateIEDs(AllSclIeds);
                        }
                        break;

                    case WorkerTasks.CloseFile:
                        TaskCloseFile();
                        break;

                    // Classifies only the caller's SelectedSclIeds. If that is null while the
                    // project has devices, the foreach throws and the catch below reports failure.
                    case WorkerTasks.ValidateIED:
                        TaskValidateIEDs(SelectedSclIeds);
                        break;

                    case WorkerTasks.ValidateIEDs:
                        TaskValidateIEDs(AllSclIeds);
                        break;

                    // Import runs first. The checked IEDs are then classified again so their
                    // states reflect the devices that were just created.
                    case WorkerTasks.ImportIEDs:
                        TaskImportIEDs();
                        TaskValidateIEDs(CheckedSclIeds);
                        break;
                }
            }
            catch
            {
                // Any exception from any task ends the run as a failure instead of reaching the
                // worker's completion as an error.
                Succeeded = false;
            }
        }

        /// <summary>
        /// Method called when worker is terminated
        /// </summary>
        /// <param name="e">Reference of DoWorkEventArgs instance</param>
        protected override void OnRunWorkerCompleted(RunWorkerCompletedEventArgs e)
        {
            // check the has warnings flag
            try
            {  
                // Status is set to Warning before the base completion runs, so the value is
                // already in place for it. The finally block makes sure the base call happens even
                // if the setter throws.
                if (HasWarnings)
                {
                    Status = BackgroundOperationStatus.Warning;
                }
            }
            finally
            {
                base.OnRunWorkerCompleted(e);
            }
        }

        /// <summary>
        /// Method called when worker is canceled
        /// </summary>
        protected override void OnRunWorkerCanceled()
        {
            base.OnRunWorkerCanceled();
        }

        #endregion

        #region Task Methods

        /// <summary>
        /// Validate the scl file
        /// 
        /// if the settings say so validate the file against the schema
        /// </summary>
        private void TaskValidateFile()
        {
            // Starts out successful. Only a declined dialog after a failed schema check turns this
            // to false, so with validation switched off in settings the task always succeeds.
            Succeeded = true;

            // validate against the scl schema
            if (Studio.Settings.Properties.Settings.Default.ValidateAgainstSclSchema)
            {
                string reason = string.Empty;
                // ValidateSclFile fills reason through the ref parameter. That text becomes the
                // first line of the dialog, followed by the question asking whether to continue.
                if (!SclFileWrapper.ValidateSclFile(ref reason))
                {
                    Form form = ServicesManager.Get<IApplicationController>().GetActiveForm();
                    string caption = LanguageResources.GetString("ValidateFail");
                    string text = string.Format("{0}\r\n{1}", reason, LanguageResources.GetString("DoYouWishToContinue"));
                    string checkBoxText = LanguageResources.GetString("DoNotValidateAgainstSchemaInFuture");
                    DialogResult result = DialogResult.None;

                    // When the active form belongs to another thread, which is the case from the
                    // background worker, the dialog runs through Invoke and its boxed DialogResult
                    // is cast back. Otherwise it is shown directly.
                    if (ServicesManager.Get<IApplicationController>().GetActiveForm().InvokeRequired)
                        result = (DialogResult)ServicesManager.Get<IApplicationController>().GetActiveForm().Invoke(new ShowMessageWithCheckBoxDelegate(ShowMessageWithCheckBox), new object[] { form, caption, text, MessageBoxButtons.YesNo, MessageBoxIcon.Hand, checkBoxText, false, false });
                    else
                        result = ShowMessageWithCheckBox(form, caption, text, MessageBoxButtons.YesNo, MessageBoxIcon.Hand, checkBoxText, false, false);

                    // Any answer other than Yes, including closing the dialog, stops the file from
                    // passing validation.
                    if (result != DialogResult.Yes)
                    {
                        this.Succeeded = false;
                    }
                }
            }
        }

        /// <summary>
        /// StudioMessageBox takes text before caption, so the arguments are swapped here. This
        /// keeps caption-first order for the delegate and its callers.
        /// </summary>
        DialogResult ShowMessage(IWin32Window owner, string caption, string text, MessageBoxButtons buttons, MessageBoxIcon icon)
        {
            return StudioMessageBox.Show(owner, text, caption, buttons, icon);
        }

        DialogResult ShowMessageWithCheckBox(IWin32Window owner, string caption, string text, MessageBoxButtons buttons, MessageBoxIcon icon, string checkBoxText, bool checkBoxState, bool checkBoxFinalState)
        {
            // checkBoxFinalState receives the checkbox's state at the time the dialog closes. The
            // value passed in for it is overwritten.
            DialogResult result =  StudioMessageBox.Show(owner, text, caption, buttons, icon, checkBoxText, checkBoxState, out checkBoxFinalState);
            // Only a Yes answer persists the checkbox. On No the setting stays as it was.
            if (result == DialogResult.Yes)
            {
                // Stored inverted and saved at once. A ticked box sets ValidateAgainstSclSchema to
                // false, so later TaskValidateFile runs skip the schema check entirely.
                Studio.Settings.Properties.Settings.Default.ValidateAgainstSclSchema = !checkBoxFinalState;
                Studio.Settings.Properties.Settings.Default.Save();
            }

            return result;
        }
        /// <summary>
        /// Load the scl file
        /// 
        /// extract all the ied's that can be imported
        /// </summary>
        private void TaskLoadFile()
        {
            // The file header id read next ties devices created by an import back to this SCL
            // file. ValidateIED compares against it later to recognise those devices.
            Succeeded = SclFileWrapper.LoadSclFile();
            if (Succeeded)
            {
                // get the header id for link scl file/scl ieds against the data project
                mSclFileWrapperId = SclFileWrapper.GetSclFileHeaderId();
            }
			
            // Despite its name, this flag only records that at least one IED had invalid model
            // numbers. The single warning is shown after the loop, not once per IED.
            bool messageInvalidModelNumbersAlreadyShow = false;
            int count = SclFileWrapper.GetIedCount();

            // Cancellation returns at once, leaving mAllSclIeds partly filled and skipping the
            // warning.
            for (int i = 0; i < count; i++)
            {
                // check if cancelation as been requested
                if (CancellationPending)
                    return;

                ISclIed sclIed = SclFileWrapper.GetIed(i);
                if (sclIed.InvalidModelNumbers.Count > 0)
                {
                    messageInvalidModelNumbersAlreadyShow = true;
                }
				
				// An IED is kept if it has any supported model number or no invalid ones. For
				// example, 0 supported and 2 invalid is dropped; 1 supported and 1 invalid is
				// kept, though it still triggers the warning.
				if (sclIed.SupportedModelNumbers.Count > 0 || sclIed.InvalidModelNumbers.Count == 0)
				{
					mAllSclIeds.Add(sclIed);
				}
            }

            if (messageInvalidModelNumbersAlreadyShow)
            {
                Form form = ServicesManager.Get<IApplicationController>().GetActiveForm();
                string caption = string.Format("{0}...", LanguageResources.GetString("ImportingSCL"));
                string text = string.Format(LanguageResources.CultureInformation, LanguageResources.GetString("SclWarningOneOrMoreModelNumberEntriesInTheFileAreInvalid"));
                MessageBoxButtons buttons = MessageBoxButtons.OK;
                MessageBoxIcon icon = MessageBoxIcon.Warning;

                // Same marshalling as in TaskValidateFile. The OK-only warning returns no decision
                // that the task uses.
                if (ServicesManager.Get<IApplicationController>().GetActiveForm().InvokeRequired)
                    ServicesManager.Get<IApplicationController>().GetActiveForm().Invoke(new ShowMessageDelegate(ShowMessage), new object[] { form, caption, text, buttons, icon });
                else
                    ShowMessage(form, caption, text, buttons, icon);
            }
        }

        /// <summary>
        /// Close the scl file
        /// </summary>
        private void TaskCloseFile()
        {
            // Releases the wrapper's resources. mSclFileWrapper keeps referring to the disposed
            // object afterwards.
            SclFileWrapper.Dispose();
        }

        /// <summary>
        /// Validate an ied against the project
        /// </summary>
        /// <param name="ied">The scl ied</param>
        /// <param name="devices">The device to validate against</param>
        /// <param name="linkedDevice">Get the linked device</param>
        /// <returns>Returns the state of the scl ied</returns>
        private SclIedState ValidateIED(ISclIed ied, DataDevice[] devices, out DataDevice linkedDevice)
        {
            // This starting state holds when no device matches. It depends only on the IED's own
            // flag, the one read again when a linked device is found.
            SclIedState state = ied.IsMelrovexIed ? SclIedState.Melrovex : SclIedState.None;
            linkedDevice = null;
            // The first device imported from SCL that matches both the file id and the IED name
            // decides the result and ends the loop. Name matches on devices not imported from SCL
            // keep the loop going, so the last such match wins unless an imported device matches
            // later.
            foreach (DataDevice device in devices)
            {
                if (device.ImportedFromScl)
                {
                    // string.Compare is case-sensitive here, and 0 means equal. Two null ids also
                    // compare as 0.
                    bool sameFileId = (string.Compare(device.SclFileId, mSclFileWrapperId) == 0);
                    bool sameIedName = (string.Compare(device.SclIedName, ied.Name) == 0);
                    
                    // if have different file or
                    // have diferent ied names go to the next device
                    if (!sameFileId || !sameIedName)
                        continue;

                    state = ied.IsMelrovexIed ? SclIedState.ExistsInModelAndMelrovexIed : SclIedState.ExistsInModelAndNotMelrovexIed;
                    linkedDevice = device;

                    // Example: with ModelNumber empty and the device's PresentedModel accepted,
                    // the IED takes that model. With "ABC" against "abc", the case-insensitive
                    // compare finds them equal and the state stays. Any other value, or a model
                    // the IED rejects, gives AlreadyExistsInModelButWithDifferentModel.
                    if (ied.IsModelNumberValid(linkedDevice.PresentedModel))
                    {
                        if (string.IsNullOrEmpty(ied.ModelNumber))
                        {
                            ied.ModelNumber = linkedDevice.PresentedModel;
                        }
                        else if (string.Compare(ied.ModelNumber, linkedDevice.PresentedModel, true) != 0)
                        {
                            state = SclIedState.AlreadyExistsInModelButWithDifferentModel;
                        }
                    }
                    else
                        state = SclIedState.AlreadyExistsInModelButWithDifferentModel;

                    // Stops at the first linked imported device, so linkedDevice and state are not
                    // overwritten by later devices.
                    break;
                }
                else
                {
                    // Matches a device not created from SCL by its Name alone, case-sensitive. The
                    // loop does not stop here.
                    if (string.Compare(device.Name, ied.Name) == 0)
                    {
                        state = SclIedState.AlreadyExistsInModelOfMelrovexFormat;
                        linkedDevice = device;
                    }
                }
            }

            return state;
        }

        /// <summary>
        /// Validate the scl ieds against the project.
        /// </summary>
        /// <param name="ieds">The scl ieds list to validate</param>
        private void TaskValidateIEDs(ReadOnlyCollection<ISclIed> ieds)
        {
            // With an empty project nothing is classified, and each IED keeps whatever state it
            // had before.
            if (mDataFacade.MainContainer.Container.Elements.Count == 0)
                return;
			
            // Only devices under the first top-level element are compared against.
            IElement top = mDataFacade.MainContainer.Container.Elements[0];
            DataDevice[] devices = mDataFacade.GetDevices(top);
			if (devices == null)
				return;
			
            foreach (ISclIed ied in ieds)
            {
                DataDevice linkedDevice = null;
                // Only the state is kept. The linked device found for it is discarded here.
                ied.State = ValidateIED(ied, devices, out linkedDevice);
            }
        }

        /// <summary>
        /// Import the selected scl ids
        /// </summary>
        private void TaskImportIEDs()
        {
            // Imports go under the element selected in the tree. If nothing is selected, the task
            // returns and Succeeded stays as InitCanceledAndSucceededFlags set it.
            IElementProxy selectedProxy = mDataFacade.SelectedElement;
            if (selectedProxy == null)
                return;

            Succeeded = true;

            ChangeMessage(string.Format("{0}...", LanguageResources.GetString("ImportingSCL")));
			
			// A missing checked list fails the run with a message instead of throwing in the loop
			// below.
			if (CheckedSclIeds == null)
			{
				ChangeMessage(LanguageResources.GetString("ImportSCLFail"));
				Succeeded = false;
				return;
			}

            // All collected IEDs are reclassified against the current project so that ImportIED's
            // switch acts on up-to-date states.
            TaskValidateIEDs(this.AllSclIeds);
            foreach (ISclIed ied in CheckedSclIeds)
            {
                // ImportIED assigns Succeeded for each IED, so after the loop it holds whatever
                // the last IED that assigned it left there.
                ImportIED(ied, selectedProxy.Data);
            }

            // refresh the tree
            mDataFacade.SelectedElement = selectedProxy;
        }

        /// <summary>
        /// Create a mcl file
        /// </summary>
        /// <param name="device">The device to insert into</param>
        /// <param name="ied">The ied</param>
        /// <returns>Retutns true of false if has sucess or not</returns>
        private bool CreateMCLFile(DataDevice device, ISclIed ied)
        {
            // Only the device's first port is used. A null or empty port list ends with false
            // before anything is written.
            DataFileFolder fileFolder = null;
            DataDevicePort[] devicePorts = device.GetAllChildrenByType<DataDevicePort>();
            if (devicePorts == null)
                return false;

            if (devicePorts.Length == 0)
                return false;

            DataDevicePort devicePort = devicePorts[0];
            foreach (IElement element in devicePort.Elements)
            {
                DataFileFolder tempFileFolder = element as DataFileFolder;
                if (tempFileFolder != null)
                {
                    // Reuses the first folder on the port whose FolderTypeId is 9.
                    if (tempFileFolder.FolderTypeId == 9)
                    {
                        fileFolder = tempFileFolder;
                        break;
                    }
                }
            }

            if (fileFolder == null)
            {
                ChangeMessage(string.Format("{0}...", LanguageResources.GetString("AddingAFileFolder")));

                // If no such folder exists, one is created with the "*.mcl" pattern and inserted
                // under the port. This happens before its full path is resolved below.
                fileFolder = new DataFileFolder(-1, (int)FileFolderEnum.IEC61850, string.Empty, string.Empty, string.Empty, "*.mcl", devicePort);
                mDataFacade.MainContainer.Insert(fileFolder, devicePort);
            }
			
			// Example: a device named Feeder1 gives "Feeder1.mcl" inside the folder's full path,
			// so a second device with the same name would target the same file.
			string mclParentDirectory = FileUtilities.GetFullPath(fileFolder);
            string mclFile = device.Name + ".mcl";
            string mclCompletePath = Path.Combine(mclParentDirectory, mclFile);
            if (System.IO.File.Exists(mclCompletePath))
            {
                IWin32Window form = ServicesManager.Get<IApplicationController>().GetActiveForm();
                string caption = string.Format("{0}...", LanguageResources.GetString("ImportingSCL"));
                string text = string.Format(LanguageResources.CultureInformation, LanguageResources.GetString("AnMCL61850FileOfTheSameNameAlreadyExistsForDevice"), device.Name);
                MessageBoxButtons buttons = MessageBoxButtons.YesNo;
                MessageBoxIcon icon = MessageBoxIcon.Warning;
                DialogResult result = DialogResult.None;

                if (ServicesManager.Get<IApplicationController>().GetActiveForm().InvokeRequired)
                    result = (DialogResult)ServicesManager.Get<IApplicationController>().GetActiveForm().Invoke(new ShowMessageDelegate(ShowMessage), new object[] { form, caption, text, buttons, icon });
                else
                    result = ShowMessage(form, caption, text, buttons, icon);

                // Declining keeps the existing file. With more than one checked IED the import
                // goes on with a warning; with a single one the whole operation is cancelled.
                // Either way the method returns true.
                if (result == DialogResult.No)
                {
                    ChangeMessage(string.Format("{0}: {1}", mclFile, LanguageResources.GetString("FileAlreadyExists")));
                    if (CheckedSclIeds.Count > 1)
                        HasWarnings = true;
                    else
                        Cancel();

                    return true;
                }
                else
                {
                    // Accepting deletes the old file first, so CreateMclFile writes a fresh one at
                    // the same path.
                    System.IO.File.Delete(mclCompletePath);
                }
            }

            if (SclFileWrapper.CreateMclFile(ied, mclCompletePath))
            {
                ChangeMessage(string.Format("{0}...", LanguageResources.GetString("AddingAFile")));
                IFileProxy fileProxy = null;
                // Looks for a proxy whose path matches, ignoring case, so re-importing over an
                // existing file does not add a second DataFile entry to the folder.
                foreach (IElement element in fileFolder.Elements)
                {
                    IFileProxy tempProxy = mDataFacade.Proxies[element] as IFileProxy;
                    if (tempProxy != null && tempProxy.Path.Equals(mclCompletePath, StringComparison.InvariantCultureIgnoreCase))
                    {
                        fileProxy = tempProxy;
                        break;
                    }
                }

                if (fileProxy == null)
                {
                    DataFile dataFile = new DataFile(-1, mclFile, fileFolder);
                    mDataFacade.MainContainer.Insert(dataFile, fileFolder);
                }
            }
            else
            {
                // A failed write reports the message and returns false, which ImportIED stores in
                // Succeeded.
                ChangeMessage(LanguageResources.GetString("CannotCreateAFile"));
                return false;
            }

            return true;
        }

        /// <summary>
        /// Create a cid file
        /// </summary>
        /// <param name="device">The device to insert into</param>
        /// <param name="ied">The ied</param>
        /// <returns>Retutns true of false if has sucess or not</returns>
        private bool CreateCIDFile(DataDevice device, ISclIed ied)
        {
            // Same lookup and overwrite flow as CreateMCLFile, but it makes sure two folders exist
            // on the first port: the type 9 "*.mcl" folder and a type 14 "*.cid" folder. The file
            // goes into the second.
            DataFileFolder fileFolder = null;
            DataDevicePort[] devicePorts = device.GetAllChildrenByType<DataDevicePort>();
            if (devicePorts == null)
                return false;
			
            if (devicePorts.Length == 0)
                return false;
			
            DataDevicePort devicePort = devicePorts[0];
            foreach (IElement element in devicePort.Elements)
            {
                DataFileFolder tempFileFolder = element as DataFileFolder;
                if (tempFileFolder != null)
                {
                    if (tempFileFolder.FolderTypeId == 9)
                    {
                        fileFolder = tempFileFolder;
                        break;
                    }
                }
            }

            if (fileFolder == null)
            {
                ChangeMessage(string.Format("{0}...", LanguageResources.GetString("AddingAFileFolder")));

                fileFolder = new DataFileFolder(-1, (int)FileFolderEnum.IEC61850, string.Empty, string.Empty, string.Empty, "*.mcl", devicePort);
                mDataFacade.MainContainer.Insert(fileFolder, devicePort);
            }

            // Cleared so the next search starts over. fileFolder ends up as the type 14 folder,
            // found or created.
            fileFolder = null;
            foreach (IElement element in devicePort.Elements)
            {
                DataFileFolder tempFileFolder = element as DataFileFolder;
                if (tempFileFolder != null)
                {
                    if (tempFileFolder.FolderTypeId == 14)
                    {
                        fileFolder = tempFileFolder;
                        break;
                    }
                }
            }

            if (fileFolder == null)
            {
                ChangeMessage(string.Format("{0}...", LanguageResources.GetString("AddingAFileFolder")));

                // Created with the IEC61850Ed2 folder kind and the "*.cid" pattern when the port
                // has no type 14 folder.
                fileFolder = new DataFileFolder(-1, (int)FileFolderEnum.IEC61850Ed2, string.Empty, string.Empty, string.Empty, "*.cid", devicePort);
                mDataFacade.MainContainer.Insert(fileFolder, devicePort);
            }


			string cidParentDirectory = FileUtilities.GetFullPath(fileFolder);
			string cidFile = device.Name + ".cid";
            string cidCompletePath = Path.Combine(cidParentDirectory, cidFile);
            // The existing-file prompt works as in CreateMCLFile: No keeps the file and returns
            // true; Yes deletes it before writing.
            if (System.IO.File.Exists(cidCompletePath))
            {
                IWin32Window form = ServicesManager.Get<IApplicationController>().GetActiveForm();
                string caption = string.Format("{0}...", LanguageResources.GetString("ImportingSCL"));
                string text = string.Format(LanguageResources.CultureInformation, LanguageResources.GetString("AnCID61850Ed2FileOfTheSameNameAlreadyExistsForDevice"), device.Name);
                MessageBoxButtons buttons = MessageBoxButtons.YesNo;
                MessageBoxIcon icon = MessageBoxIcon.Warning;
                DialogResult result = DialogResult.None;

                if (ServicesManager.Get<IApplicationController>().GetActiveForm().InvokeRequired)
                    result = (DialogResult)ServicesManager.Get<IApplicationController>().GetActiveForm().Invoke(new ShowMessageDelegate(ShowMessage), new object[] { form, caption, text, buttons, icon });
                else
                    result = ShowMessage(form, caption, text, buttons, icon);

                if (result == DialogResult.No)
                {
                    ChangeMessage(string.Format("{0}: {1}", cidFile, LanguageResources.GetString("FileAlreadyExists")));
                    if (CheckedSclIeds.Count > 1)
                        HasWarnings = true;
                    else
                        Cancel();

                    return true;
                }
                else
                {
                    System.IO.File.Delete(cidCompletePath);
                }
            }


            ChangeMessage(LanguageResources.GetString("CreatingFile"));
            string hashOrSCDPath;

            // The extension check ignores case through ToLower. For an .scd source, a template
            // found by the IED's unique id is passed on; any other source passes its own path.
            if 	(Path.GetExtension(mSclFilePath).ToLower().Equals(".scd"))
            {
                hashOrSCDPath = mSclFileWrapper.FindTemplateEd2ByUniqueID(ied);
            }
            else
            {
                hashOrSCDPath = mSclFilePath;
            }

            // Succeeds only if the wrapper writes the .cid. The project gets a DataFile entry only
            // when no proxy in the folder already has this path.
            if (SclFileWrapper.CreateCidFile(ied, cidCompletePath, hashOrSCDPath))
            {
                ChangeMessage(string.Format("{0}...", LanguageResources.GetString("AddingAFile")));
                IFileProxy fileProxy = null;
                foreach (IElement element in fileFolder.Elements)
                {
                    IFileProxy tempProxy = mDataFacade.Proxies[element] as IFileProxy;
                    if (tempProxy != null && tempProxy.Path.Equals(cidCompletePath, StringComparison.InvariantCultureIgnoreCase))
                    {
                        fileProxy = tempProxy;
                        break;
                    }
                }

                if (fileProxy == null)
                {
                    DataFile dataFile = new DataFile(-1, cidFile, fileFolder);
                    mDataFacade.MainContainer.Insert(dataFile, fileFolder);
                }
            }
            else
            {
                ChangeMessage(LanguageResources.GetString("CannotCreateAFile"));
                return false;
            }

            return true;
        }

        /// <summary>
        /// Create a device based on a scl ied
        /// </summary>
        /// <param name="ied">The scl ied</param>
        /// <param name="parent">The parent port</param>
        private void ImportIED(ISclIed ied, IElement parent)
        {
            // Cancellation, or an IED whose ModelNumber is still empty after classification, skips
            // the IED without changing Succeeded.
            if (CancellationPending)
                return;

            if (string.IsNullOrEmpty(ied.ModelNumber))
                return;

            // Stays Any unless the first case below recognises the device type. The None case
            // always uses Any.
            ProtocolTypeEnum devicetype = ProtocolTypeEnum.Any;
            try
            {
                switch (ied.State)
                {
                    case SclIedState.Melrovex:
                        // find out the device type for the ied
                        if (ied.DeviceType.Length >= 4)
                        {
                            // Only the third character is read, and only if DeviceType has at
                            // least 4 characters. For example, "AB3C" gives M and "AB4C" gives P.
                            // Anything else, or a shorter string, leaves Any.
                            if (ied.DeviceType[2] == '3')
                                devicetype = ProtocolTypeEnum.M;
                            if (ied.DeviceType[2] == '4')
                                devicetype = ProtocolTypeEnum.P;
                        }
						
						// get the manager for the device type
						IDriverManager manager = mDataFacade.Drivers.GetManager((int)devicetype);
                        // The driver manager turns "DeviceType - DeviceModelNumber" into the
                        // expected data model file name. It stays empty when there is no manager
                        // for the type or either part is empty.
                        string expectedFileName = string.Empty;
						if (manager != null && !string.IsNullOrEmpty(ied.DeviceType) && !string.IsNullOrEmpty(ied.DeviceModelNumber))
							expectedFileName = manager.GetExpectedDataModelFilename(ied.DeviceType + " - " + ied.DeviceModelNumber);

                        // create the device
                        DataDevice device = new DataDevice(-1, (int)devicetype, ied.Name, ied.Name, ied.DeviceType, ied.DeviceModelNumber, ied.DeviceModelNumber, string.Empty, string.Empty, string.Empty, string.Empty, string.Empty, string.Empty, string.Empty, mSclFileWrapperId, ied.Name, expectedFileName, (int)SclFileWrapper.GetSclIecEdition(), false, string.Empty, string.Empty, string.Empty, string.Empty, parent);
                        // The device carries mSclFileWrapperId and the IED name, which is what
                        // ValidateIED later matches to recognise it as imported from this file.
                        ChangeMessage(string.Format("{0}: {1}...", LanguageResources.GetString("AddingADevice"), device.Name));

                        // insert the device on the tree
                        mDataFacade.MainContainer.Insert(device, parent);

                        // create the device port
                        ChangeMessage(string.Format("{0}...", LanguageResources.GetString("AddingADevicePort")));
                        // A single port is created and inserted under the new device.
                        // CreateMCLFile and CreateCIDFile look for their folders on the first
                        // port, so they find this one.
                        DataDevicePort port = new DataDevicePort(-1, (int)devicetype, true, device);
                        mDataFacade.MainContainer.Insert(port, device);

                        // analyze the folders
                        ChangeMessage(string.Format("{0}...", LanguageResources.GetString("AddingFileFolders")));
                        mDataFacade.AnalyzeDeviceFeatures(device, port);

                        // validate the imported device
                        if (mDataFacade.Proxies.Contains(device))
                        {
                            // Support is validated only when the facade has a proxy for the
                            // inserted device.
                            ChangeMessage(LanguageResources.GetString("Validation") + ": " + device.PresentedModel);
                            mDataFacade.ValidateDeviceSupport(mDataFacade.Proxies[device] as IDeviceProxy);
                        }

                        // create the file
                        switch (SclFileWrapper.GetSclIecEdition())
                        {
                            // The file kind follows the SCL edition: Ed1 writes .mcl and Ed2
                            // writes .cid. Any other edition writes no file and leaves Succeeded
                            // untouched.
                            case AIec61850SclFile.IecEdition.IEC61850Ed1:
                                Succeeded = CreateMCLFile(device, ied);
                                break;

                            case AIec61850SclFile.IecEdition.IEC61850Ed2:
                                Succeeded = CreateCIDFile(device, ied);
                                break;
                        }
                        break;

                    case SclIedState.ExistsInModelAndMelrovexIed:
                        // Checks the IED again against the devices under the import parent only.
                        // The device it links to receives the file, so no new device is created.
                        DataDevice[] devices = mDataFacade.GetDevicesForElement(parent);
						if (devices == null)
							return;

                        DataDevice sameModelIedDevice = null;
                        if (ValidateIED(ied, devices, out sameModelIedDevice) == SclIedState.ExistsInModelAndMelrovexIed)
                        {
                            switch (SclFileWrapper.GetSclIecEdition())
                            {
                                case AIec61850SclFile.IecEdition.IEC61850Ed1:
                                    Succeeded = CreateMCLFile(sameModelIedDevice, ied);
                                    break;

                                case AIec61850SclFile.IecEdition.IEC61850Ed2:
                                    Succeeded = CreateCIDFile(sameModelIedDevice, ied);
                                    break;
                            }
                        }
                        else
                        {
                            // If the IED no longer links to a matching device under this parent,
                            // it is reported as a duplicate name and the run fails.
                            ChangeMessage(string.Format(LanguageResources.CultureInformation, "{0}: {1}", ied.Name, LanguageResources.GetString("AIEDWithTheSameNameAlreadyExistsInTheSystem")));
                            Succeeded = false;
                        }
                        break;

                    case SclIedState.ExistsInModelAndNotMelrovexIed:
                    case SclIedState.AlreadyExistsInModelButWithDifferentModel:
                    case SclIedState.AlreadyExistsInModelOfMelrovexFormat:
                        ChangeMessage(string.Format(LanguageResources.CultureInformation, "{0}: {1}", ied.Name, LanguageResources.GetString("AIEDWithTheSameNameAlreadyExistsInTheSystem")));
                        // A name clash only adds a warning when several IEDs are checked. A single
                        // checked IED makes the whole run fail.
                        if (CheckedSclIeds.Count > 1)
                            HasWarnings = true;
                        else
                            Succeeded = false;
                        break;

                    case SclIedState.None:
                        // The localized family string takes the place of the IED's DeviceType,
                        // both in the driver file name and in the new device.
                        string deviceFamily = LanguageResources.GetString("NonMelrovexTandD");

						// get the manager for the device type
						IDriverManager driverManager = mDataFacade.Drivers.GetManager((int)devicetype);
						string driverFileName = string.Empty;
						if (driverManager != null && !string.IsNullOrEmpty(deviceFamily) && !string.IsNullOrEmpty(ied.DeviceModelNumber))
							driverFileName = driverManager.GetExpectedDataModelFilename(deviceFamily + " - " + ied.DeviceModelNumber);

						// Unlike the first case, this stores the edition as 2 for Ed2 and 0 for
						// anything else, uses ModelNumber instead of DeviceModelNumber, and
						// creates no port or file.
						device = new DataDevice(-1, (int)devicetype, ied.Name, ied.Name, deviceFamily, ied.ModelNumber, ied.ModelNumber, string.Empty, "ENGLISH", string.Empty, string.Empty, string.Empty, string.Empty, string.Empty, mSclFileWrapperId, ied.Name, driverFileName, (SclFileWrapper.GetSclIecEdition() == AIec61850SclFile.IecEdition.IEC61850Ed2 ? 2 : 0), false, string.Empty, string.Empty, string.Empty, string.Empty, parent);
                        ChangeMessage(string.Format("{0}: {1}...", LanguageResources.GetString("AddingADevice"), device.Name));

                        // insert the device on the tree
                        mDataFacade.MainContainer.Insert(device, parent);

                        // validate the imported device
                        if (mDataFacade.Proxies.Contains(device))
                        {
                            ChangeMessage(LanguageResources.GetString("Validation") + ": " + device.PresentedModel);
                            mDataFacade.ValidateDeviceSupport(mDataFacade.Proxies[device] as IDeviceProxy);
                        }
                        break;
                }
            }
            catch (Exception)
            {
                // An exception while importing one IED marks the run failed, and the remaining
                // checked IEDs are still attempted.
                Succeeded = false;
            }
        }
		#endregion
    }
}
