using System;
using System.Windows.Forms;
using Melrovex.Common;
using Melrovex.Globalization;
using Studio.Data.Facade;
using Studio.Data.Facade.Workers;
using Studio.Data.Library;
using Studio.Data.Model;
using Studio.Data.Model.Configuration;
using Studio.Iec61850Bridge.Interface;
using Studio.View.Controls.Dialog;
using Studio.View.Library;
using Studio.Settings.Properties;

namespace Studio.View.Module.IEC61850
{
    /// <summary>
    /// This class encapsulates services for importing and validating SCL Files.
    /// </summary>
    [CLSCompliant(false)]
    public class DocumentImportExplorerPresenter : GenericPresenter<IDocumentImportExplorerView>
    {
        private bool mDisposed;
        private Operation mOperation;
        private Iec61850OperationWorker mWorker;

        
        /// <summary>
        /// Gets the file path.
        /// </summary>
        internal string FilePath { get; }

        /// <summary>
        /// Initializes a new instance of the <see cref="DocumentImportExplorerPresenter" /> class.
        /// </summary>
        /// <param name="view">
        /// The presenter's view.
        /// </param>
        /// <param name="filePath">
        /// The SCL file path.
        /// </param>
        public DocumentImportExplorerPresenter(IDocumentImportExplorerView view, string filePath)
            : base(view)
        {
            FilePath = filePath;

            mWorker = new Iec61850OperationWorker(DataFacade, filePath);
            mWorker.OnWorked += OnRunWorkerCompleted;
            DataFacade.SelectionChanged += OnSelectionChanged;
        }

        /// <summary>
        /// Releases the unmanaged resources used by the instance of this class and optionally releases the managed resources.
        /// </summary>
        /// <param name="dispose">
        /// <c>true</c> to release both managed and unmanaged resources; <c>false</c> to release only unmanaged resources.
        /// </param>
        protected override void Dispose(bool dispose)
        {
            // The flag is set even when disposal is skipped, so repeated calls release the worker
            // and the base only once.
            if (!mDisposed)
            {
                try
                {
                    if (dispose)
                    {
                        if (mWorker != null)
                        {
                            // Pumps the message loop until the worker finishes before it is
                            // disposed. Completion handlers that touch the view can still run
                            // during this wait.
                            while (mWorker.IsBusy)
                            {
                                Application.DoEvents();
                            }

                            mWorker.Dispose();
                        }
                    }
                }
                finally
                {
                    base.Dispose(dispose);
                }
            }

            mDisposed = true;
        }

        /// <summary>
        /// See <see cref="Studio.Data.Facade.Workers.Iec61850OperationWorker" />.
        /// </summary>
        internal bool IsWorking => mWorker.IsBusy;

        /// <summary>
        /// See <see cref="Studio.Data.Facade.Workers.Iec61850OperationWorker" />.
        /// </summary>
        internal void Cancel()
        {
            mWorker.Cancel();
        }

        /// <summary>
        /// See <see cref="Studio.Data.Facade.Workers.Iec61850OperationWorker" />.
        /// </summary>
        /// <param name="operation">IEC 61850 operation to perform with task to launch.</param>
        internal void Start(Operation operation)
        {
            // The operation is stored before the busy check, so a call made while the worker is
            // busy still replaces the operation that OnRunWorkerCompleted will act on, even though
            // no task starts.
            mOperation = operation;
            
            if (mWorker == null || mWorker.IsBusy)
            {
                return;
            }

            switch (mOperation)
            {
                case Operation.Load:
                    // Load is a two-step sequence driven by the previous task: the first Start
                    // validates the file, and OnRunWorkerCompleted calls Start(Operation.Load)
                    // again after a successful validation, which then loads it. The second call
                    // only loads because the worker's task is still ValidateFile at that point.
                    if (mWorker.Task == Iec61850OperationWorker.WorkerTasks.ValidateFile)
                    {
                        mWorker.Task = Iec61850OperationWorker.WorkerTasks.LoadFile;
                    }
                    else
                    {
                        mWorker.Task = Iec61850OperationWorker.WorkerTasks.ValidateFile;
                    }

                    break;

                case Operation.CheckSelected:
                    this.mWorker.Task = Iec61850OperationWorker.WorkerTasks.ValidateIEDs;
                    break;

                case Operation.CheckAll:
                    this.mWorker.Task = Iec61850OperationWorker.WorkerTasks.ValidateIEDs;
                    break;

                case Operation.Import:
                    this.mWorker.Task = Iec61850OperationWorker.WorkerTasks.ImportIEDs;
                    break;

                case Operation.Close:
                    this.mWorker.Task = Iec61850OperationWorker.WorkerTasks.CloseFile;
                    break;
            }

            // Succeeded and canceled flags are reset before every run so that the completion
            // handler reads only the result of this run.
            mWorker.InitCanceledAndSucceededFlags();

            switch (mOperation)
            {
                    case Operation.Load:
                    case Operation.CheckSelected:
                    case Operation.CheckAll:
                    case Operation.Close:
                        mWorker.RunWorkerAsync();
                        break;

                    // Import is the only operation whose checked items are passed to the worker
                    // before it runs; CheckSelected and CheckAll start the worker with whatever
                    // selection it already holds.
                    case Operation.Import:
                        BeforeImportOperation(mWorker);
                        // Import runs inside a progress dialog with a Cancel button instead of
                        // calling RunWorkerAsync directly; the last argument is the negation of
                        // the setting that asks for a confirmation after a successful file
                        // operation. The dialog is disposed as soon as Start returns.
                        ProgressDialog progressDialog = ProgressDialog.Create(LanguageResources.GetString("ImportSCL"), string.Format("{0}...", LanguageResources.GetString("ImportingSCL")), BackgroundChoiceButtons.Cancel, mWorker, !Studio.Settings.Properties.Settings.Default.DisplayConfirmationOfSuccessfulFileOp);
                        progressDialog.Start();
                        progressDialog.Dispose();
                        break;
            }
        }

        /// <summary>
        /// Handles the actions to perform when the work operation thread resulted.
        /// </summary>
        /// <param name="sender">Sender.</param>
        /// <param name="e">Event arguments.</param>
        private void OnRunWorkerCompleted(object sender, System.ComponentModel.RunWorkerCompletedEventArgs e)
        {
            // Completion is dispatched on the operation stored by the last Start, not on the task
            // the worker ran. Close has no case here, so nothing follows when a close finishes.
            switch (mOperation)
            {
                case Operation.Load:
                    switch (mWorker.Task)
                    {
                        case Iec61850OperationWorker.WorkerTasks.ValidateFile:
                            if (mWorker.Succeeded)
                            {
                                // Chains the second step of Load. The worker task is still
                                // ValidateFile here, so Start switches it to LoadFile.
                                Start(Operation.Load);
                            }
                            else
                            {
                                // A file that fails validation closes the view, whereas a file
                                // that fails to load keeps the view open and shows an error.
                                ViewInstance.Close();
                            }

                            break;

                        case Iec61850OperationWorker.WorkerTasks.LoadFile:
                            if (mWorker.Succeeded)
                            {
                                // Items are added to the view before it is asked to display and
                                // refresh.
                                AfterLoadOperation(mWorker);
                                ViewInstance.DisplayData();
                                ViewInstance.RefreshData();
                            }
                            else
                            {
                                this.ViewInstance.DisplayError(LanguageResources.GetString("CannotReadFile"));
                            }

                            break;
                    }

                    break;

                case Operation.CheckSelected:
                case Operation.CheckAll:
                case Operation.Import:
                    ViewInstance.DisplayData();
                    ViewInstance.RefreshData();
                    break;
            }
        }

        /// <summary>
        /// Performs after-load operation.
        /// </summary>
        /// <param name="mWorker">Worker instance.</param>
        private void AfterLoadOperation(Iec61850OperationWorker mWorker)
        {
            var sclIeds = mWorker.AllSclIeds;

            // A null device list adds nothing and is not treated as an error.
            if (sclIeds != null)
            {
                foreach (var ied in sclIeds)
                {
                    ViewInstance.AddItem(ied);
                }
            }
        }

        /// <summary>
        /// Performs before-validation operation.
        /// </summary>
        /// <param name="mWorker">Worker instance.</param>
        private void BeforeValidateOperation(Iec61850OperationWorker mWorker)
        {
            mWorker.SelectedSclIeds = ViewInstance.SelectedItems;
        }

        /// <summary>
        /// Performs before-import operation.
        /// </summary>
        /// <param name="mWorker">Worker instance.</param>
        private void BeforeImportOperation(Iec61850OperationWorker mWorker)
        {
            mWorker.CheckedSclIeds = ViewInstance.CheckedItems;
        }

        /// <summary>
        /// Update all the data related to selected device.
        /// </summary>
        /// <param name="sender">The source <see cref="object"/> of this event.</param>
        /// <param name="e">An <see cref="EventArgs&lt;IElementProxy&gt;"/> that contains the event data.</param>
        private void OnSelectionChanged(object sender, EventArgs<IElementProxy> e)
        {
            ViewInstance.PrepareForImport(e.Content);
        }

        /// <summary>
        /// Check if Device exist
        /// </summary>
        /// <param name="ied">The SCL IED whose supported model numbers are looked up.</param>
        /// <returns><c>true</c> if a device of a supported model exists; otherwise <c>false</c>.</returns>
        internal bool CheckIfDeviceExist(ISclIed ied)
        {
            // Only the first element of the main container is searched for devices; this throws if
            // that container has no elements.
            var containerElement = DataFacade.MainContainer.Container.Elements[0];
            // Returns true at the first device whose model id equals any model number the IED
            // supports. With no devices, or no supported model numbers, the result is false.
            foreach (var device in DataFacade.GetDevices(containerElement))
            {
                foreach (var modelNumber in ied.SupportedModelNumbers)
                {
                    if (modelNumber == device.ModelId)
                    {
                        return true;
                    }
                }
            }

           return false;
        }
    }
}
