/*
 * Reads two files in the background into one shared comparison collection, left side from ProxyA
 * and then right side from ProxyB, and hands the result to a compare view together with a fixed
 * set of filters. LoadData disables the view and starts the worker. The worker fills the
 * collection, forwarding each file's read progress as a percentage. On completion the view either
 * shows the data or shows an error alert and closes. The presenter also opens the source file
 * behind a comparison entry in an editor, and on dispose deletes ProxyB's file when it is
 * temporary.
 */
#region

using Studio.MsgBox;
using System;
using System.IO;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using Melrovex.Common;
using Studio.Data.Facade.FilesManagement;
using Studio.Data.Library;
using System.ComponentModel;
using Melrovex.Globalization;
using Studio.Data.Driver;
using Studio.View.Library;
using Studio.Logger;
using Studio.Security;
using System.Windows.Forms;
using Studio.Data.Model;
using Studio.Data.Model.Configuration;
using Studio.Infrastructure;
using Studio.Data.Driver.File;
using WinFormsUI.Docking;

#endregion

namespace Studio.View.Module.Document
{
    /// <summary>
    /// The DocumentComparePresenter class is used to manage 2 FileProxy collections.
    ///	Manages comparing each CompareInfo of the collections.
    /// </summary>
    public class DocumentComparePresenter : GenericPresenter<IDocumentCompareView>
    {
        /// <summary>
        /// Filled on the worker thread and read by the view only after completion; it is cleared at
        /// the start of every run, so both sides of one run always come from the same pass.
        /// </summary>
        protected CompareInfoCollection mCollection;
        protected BackgroundWorker mWorker;

        /// <summary>
        /// The left side and the comparison protocol both come from ProxyA.
        /// </summary>
        public IFileProxy ProxyA { get; set; }
        public IFileProxy ProxyB { get; set; }
        public FiltersCollection Filters { get; private set; }

        /// <summary>
        /// Travels as DoWork's e.Result to CompareWorkerWorkCompleted, which picks the message or
        /// the success path from it.
        /// </summary>
        protected enum PrepareComparisonResult
        {
            SUCCESS = 0,
            CANNOT_READ_FILE,
            FILE_NOT_COMPARABLE,
            OUT_OF_MEMORY
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="DocumentComparePresenter"/> class.
        /// </summary>
        public DocumentComparePresenter(IDocumentCompareView view)
            : base(view)
        {
            // Filters are added in this order and handed to the view on success; Equal is the only
            // one created with false.
            Filters = new FiltersCollection();
            Filters.Add(new ConflictCompareFilter(FilterTypes.Conflict.ToString(), true));
            Filters.Add(new LeftOnlyCompareFilter(FilterTypes.LeftOnly.ToString(), true));
            Filters.Add(new RightOnlyCompareFilter(FilterTypes.RightOnly.ToString(), true));
            Filters.Add(new EqualsCompareFilter(FilterTypes.Equal.ToString(), false));

            mCollection = new CompareInfoCollection();

            InitalizeWorker();
        }

        /// <summary>
        /// Initalize work background work
        /// </summary>
        protected void InitalizeWorker()
        {
            // Cancellation and progress flags are not set here but at the start of DoWork, so
            // CancelWork and Dispose cannot cancel anything before the first run has begun.
            mWorker = new BackgroundWorker();
            mWorker.DoWork += CompareWorkerOnDoWork;
            mWorker.RunWorkerCompleted += CompareWorkerWorkCompleted;
            mWorker.ProgressChanged += CompareWorkerProgressChanged;
        }

        public void CancelWork()
        {
            // CancelAsync only sets CancellationPending, and DoWork checks that flag only after
            // both files are read, so a read in progress always runs to its end.
            if (mWorker != null && mWorker.WorkerSupportsCancellation)
            {
                mWorker.CancelAsync();
            }
        }

        /// <summary>
        /// Read file in background
        /// </summary>
        protected void CompareWorkerOnDoWork(object sender, DoWorkEventArgs e)
        {
            // Set on the worker thread before any file is read, so the ReportProgress calls from
            // OnProgressChanged are allowed.
            mWorker.WorkerSupportsCancellation = true;
            mWorker.WorkerReportsProgress = true;
            try
            {
                mCollection.Clear();

                // If ProxyA or its TypedData is null, the exception is caught below and the run
                // ends as CANNOT_READ_FILE.
                ProtocolTypeEnum protocol = (ProtocolTypeEnum)ProxyA.TypedData.ProtocolType;
                e.Result = FillCollection(CompareInfoCollection.Side.FileLeft, protocol, ProxyA);

                // The right file is read only when the left one succeeded, so a left-side failure
                // code is the one the view reports.
                if ((PrepareComparisonResult)e.Result == PrepareComparisonResult.SUCCESS)
                {
                    e.Result = FillCollection(CompareInfoCollection.Side.FileRight, protocol, ProxyB);
                }

                // Cancelled runs skip the result switch on completion and just close the view.
                if (mWorker.CancellationPending)
                {
                    e.Cancel = true;
                }
            }
            catch (Exception exc)
            {
                // Any exception thrown while reading either side, not only file errors, is logged
                // and reported as CANNOT_READ_FILE.
                EventLogger.Instance.WriteException(exc);
                e.Result = PrepareComparisonResult.CANNOT_READ_FILE;
            }
        }

        /// <summary>
        /// Converts the file's progress to a percentage, multiplying before dividing so integer
        /// division keeps precision: current 250 of max 1000 gives 25000 / 1000 = 25. ProgressMax
        /// must be non-zero.
        /// </summary>
        private void OnProgressChanged(object sender, AProgressMonitorEventArgs e)
        {
            if (mWorker.IsBusy)
            {
                // BackgroundWorker raises ProgressChanged on the thread that called RunWorkerAsync
                // when that thread has a synchronization context, such as the WinForms UI thread.
                this.mWorker.ReportProgress(e.ProgressCurrent * 100 / e.ProgressMax);
            }
        }

        /// <summary>
        /// Return result of background work
        /// </summary>
        protected void CompareWorkerWorkCompleted(object sender, RunWorkerCompletedEventArgs e)
        {
            //If file was correctly opened - fill views collection
            if (!e.Cancelled)
            {
                // Result is read only when not cancelled, because BackgroundWorker throws on
                // reading Result of a cancelled run.
                switch ((PrepareComparisonResult)e.Result)
                {
                    case PrepareComparisonResult.SUCCESS:
                        // The view receives a read-only wrapper over mCollection, not a copy, so a
                        // later LoadData clears what the view holds.
                        ViewInstance.PrepareData(new ReadOnlyCollection<CompareInfo>(mCollection));
                        ViewInstance.ShowData(Filters);
                        // Re-enables the view and clears the loading text set by LoadData.
                        this.ViewInstance.SetViewState(true, "", true);
                        return;
                    // Each error case shows its localized message first, then closes the view.
                    case PrepareComparisonResult.CANNOT_READ_FILE:
                        this.ShowErrorAlert(LanguageResources.GetString("CannotReadFile"));
                        this.ViewInstance.Close();
                        return;
                    case PrepareComparisonResult.FILE_NOT_COMPARABLE:
                        this.ShowErrorAlert(LanguageResources.GetString("FileIsNotComparable"));
                        this.ViewInstance.Close();
                        return;
                    case PrepareComparisonResult.OUT_OF_MEMORY:
                        this.ShowErrorAlert(LanguageResources.GetString("OutOfMemory"));
                        this.ViewInstance.Close();
                        return;
                    default:
                        return;
                }
            }

            // Reached only when the run was cancelled.
            if (this.ViewInstance != null)
            {
                this.ViewInstance.Close();
            }
        }

        /// <summary>
        /// Negative percentages are ignored; the maximum is always 100 to match OnProgressChanged's
        /// scale.
        /// </summary>
        protected void CompareWorkerProgressChanged(object sender, ProgressChangedEventArgs e)
        {
            if ((e.ProgressPercentage >= 0) && (ViewInstance != null))
            {
                ViewInstance.SetProgress(e.ProgressPercentage, 100);
            }
        }

        /// <summary>
        /// Returns CANNOT_READ_FILE when the proxy is null, the path has invalid characters or does
        /// not exist, the driver throws or returns nothing, or the wrapper is not an AFileSetting.
        /// </summary>
        private PrepareComparisonResult FillCollection(CompareInfoCollection.Side option, ProtocolTypeEnum protocol, IFileProxy proxy)
        {
            if (proxy == null) return PrepareComparisonResult.CANNOT_READ_FILE;

            PrepareComparisonResult result = PrepareComparisonResult.SUCCESS;

            AFileSetting comparableFile = null;
            if (proxy.Path.IndexOfAny(Path.GetInvalidPathChars()) < 0 && System.IO.File.Exists(proxy.Path))
            {
                object fileWrapper = null;
                try
                {
                    DataDevice dataDevice = proxy.TypedData.GetFirstParentByType<DataDevice>();
                    // The driver manager is chosen by the protocol taken from ProxyA; any
                    // exception here is swallowed and leaves fileWrapper null, which leads to
                    // CANNOT_READ_FILE.
                    fileWrapper = DataFacade.Drivers.GetManager((int)protocol).GetFileWrapper(proxy.Path, dataDevice, FileFolderEnum.Output, true);
                }
                catch (Exception) { }

                if (fileWrapper != null)
                {
                    comparableFile = fileWrapper as AFileSetting;
                    if (comparableFile == null)
                    {
                        // A wrapper that is not an AFileSetting cannot be read by this code, so it
                        // is disposed when possible before reporting CANNOT_READ_FILE.
                        IDisposable iDisposable = fileWrapper as IDisposable;
                        if (iDisposable != null)
                        {
                            iDisposable.Dispose();//dispose file wrapper
                        }
                    }
                }
            }

            if (comparableFile != null)
            {
                try
                {
                    // Name and directory are split from the full path before reading, e.g.
                    // "C:\data\a.cfg" gives "a.cfg" and "C:\data".
                    comparableFile.FileName = Path.GetFileName(proxy.Path);
                    comparableFile.FilePath = Path.GetDirectoryName(proxy.Path);
                    comparableFile.Language = comparableFile.GetLanguageFromFile();
                    comparableFile.ProgressChanged += new EventHandler<AProgressMonitorEventArgs>(OnProgressChanged);

                    // Shows a localized prefix and the bare file name, e.g. "Loading: a.cfg".
                    ViewInstance.SetProgressMessage($"{LanguageResources.GetString("Loading")}: {Path.GetFileName(proxy.Path)}");

                    //open file, get number available settings and class required to load settings / resources            
                    int readFile = ReadDocument(comparableFile, proxy);
                    // D_SUCCESS fills the collection, D_OUT_OF_MEMORY maps to OUT_OF_MEMORY, and
                    // every other code maps to FILE_NOT_COMPARABLE.
                    if (readFile == (int)DataCode.D_SUCCESS)
                    {
                        FillCollection(option, comparableFile.SettingsCollection);
                    }
                    else
                    {
                        if (readFile == (int)DataCode.D_OUT_OF_MEMORY)
                            result = PrepareComparisonResult.OUT_OF_MEMORY;
                        else
                            result = PrepareComparisonResult.FILE_NOT_COMPARABLE;
                    }
                }
                finally
                {
                    // Runs even when Read throws; such an exception then reaches DoWork's catch
                    // and becomes CANNOT_READ_FILE.
                    comparableFile.Dispose();
                }
            }
            else
            {
                result = PrepareComparisonResult.CANNOT_READ_FILE;
            }
            return result;
        }

        /// <summary>
        /// Virtual so subclasses can change how a file is read; the proxy is not used by this
        /// default.
        /// </summary>
        protected virtual int ReadDocument(AFileSetting fileToOpen, IFileProxy proxy)
        {
            return fileToOpen.Read();
        }

        /// <summary>
        /// Get name and values of settings and insert to collection 
        /// </summary>
        protected virtual void FillCollection(CompareInfoCollection.Side option, ISettingsCollection collection)
        {
            // Walks the tree depth-first in index order: each setting is stored under the name of
            // its immediate parent collection, nested collections are recursed into, and any other
            // element is skipped.
            for (int i = 0; i < collection.Count; i++)
            {
                ISettingElement child = collection.GetChild(i);
                if (child is ISetting)
                {
                    ISetting setting = child as ISetting;
                    if (setting != null)
                    {
                        List<string> values = CreateValuesList(setting);
                        // Both sides go into the same mCollection; option selects whether the
                        // entry fills the left or the right side.
                        mCollection.SetItem(option, setting.Column, setting.Row, collection.Name, child.Name, values, child.Visible, setting.Enabled, setting.EnabledFPC, setting.Type.ToString(), child.Description);
                    }
                }
                else if (child is ISettingsCollection)                
                {
                    FillCollection(option, child as ISettingsCollection);
                }
            }
        }

        /// <summary>
        /// Get value of setting in presentation format
        /// </summary>
        protected virtual List<string> CreateValuesList(ISetting setting)
        {
            // Returns a one-element list; overrides can return more values per setting.
            if (setting == null) return null;
            return new List<string> { FormatValue(setting.ValuePresentation, setting.Unit) };
        }

        /// <summary>
        /// Appends the unit without a separator unless the trimmed value already contains the
        /// trimmed unit: "5" with "mm" gives "5mm", and "5 mm" with "mm" stays "5 mm". A unit of
        /// only spaces trims to "", which every string contains, so nothing is appended.
        /// </summary>
        protected string FormatValue(string value, string unit)
        {
            if (value == null) return null;
            var result = value;
            if (!String.IsNullOrEmpty(unit) && (!value.Trim().Contains(unit.Trim())))
            {
                result = value + unit;
            }

            return result;
        }

        /// <summary>
        /// Get information about background worker busy state
        /// </summary>
        /// <value>
        /// 	<c>true</c> if this instance is busy; otherwise, <c>false</c>.
        /// </value>
        public bool IsBusy
        {
            get { return mWorker.IsBusy; }
        }

        /// <summary>
        /// Disable view in working state and start section - load section
        /// </summary>
        public void LoadData()
        {
            // The view is disabled before the worker starts; RunWorkerAsync throws if a run is
            // still busy, which callers can check with IsBusy.
            ViewInstance.SetViewState(false, LanguageResources.GetString("Loading") + "...", false);
            mWorker.RunWorkerAsync();
        }

        /// <summary>
        /// Dispose the object.
        /// </summary>
        protected override void Dispose(Boolean dispose)
        {
            try
            {
                // Cancellation is requested only if a run has already set the flag; only ProxyB's
                // file is deleted, and only when it is temporary.
                if (dispose && mWorker != null)
                {
                    if (mWorker.WorkerSupportsCancellation)
                    {
                        mWorker.CancelAsync();
                    }
                    mWorker.Dispose();
                    if (ProxyB != null && ProxyB.FileIsTemporary)
                    {
                        System.IO.File.Delete(ProxyB.Path);
                    }
                }
            }
            finally
            {
                // base.Dispose runs even if deleting the temporary file throws.
                base.Dispose(dispose);
            }
        }

        protected void ShowErrorAlert(string text)
        {
            // Alerts appear only when the view is a Form; otherwise they are dropped silently.
            Form form = ViewInstance as Form;
            if (form == null) return;

            // From another thread the call re-enters itself on the form's thread through Invoke,
            // which blocks until the box is closed.
            if (form.InvokeRequired)
            {
                object[] args = { text };
                form.Invoke(new Action<String>(ShowErrorAlert), args);
                return;
            }
            StudioMessageBox.Show(form, text, LanguageResources.GetString("Error"), MessageBoxButtons.OK, MessageBoxIcon.Hand, MessageBoxDefaultButton.Button3);
        }

        /// <summary>
        /// Opens selected source file.
        /// </summary>
        /// <param name="isFileA"></param>
        /// <param name="info"></param>
        public void OpenSourceFile(bool isFileA, CompareInfo info)
        {
            // isFileA selects the left or the right file, and info is passed on so the editor can
            // show that comparison entry.
            IFileProxy fileProxy = isFileA ? ProxyA : ProxyB;

            if (!Tools.IsElementAccessible(fileProxy.Data))
            {
                return;
            }

            //If file was opened - set focus
            if (FilesManager.OpenFiles.ContainsKey(fileProxy))
            {
                var openFile = FilesManager.OpenFiles[fileProxy] as DockContent;
                var abstractFileDocument = openFile as AbstractFileDocument;
                if (abstractFileDocument != null)
                    abstractFileDocument.Parameters = info;
                openFile.Activate();
                if (abstractFileDocument != null)
                    abstractFileDocument.RefreshIfRequired();
            }
            //If file not open - find editor
            else
            {
                // FindEditor has already shown a message when it returns null.
                IFileEditor defaultEditor = FindEditor(fileProxy);
                if (defaultEditor == null) return;
                //Open file
                defaultEditor.OpenFileWithParm(ExtenstionSites[KnownExtensionSites.DockPanel] as DockPanel, fileProxy, info);

                // Selection is broadcast only after a new editor is opened, not when an open
                // document is reused.
                DataFacade.BroadcastSelection();
            }
        }


        /// <summary>
        /// Prefers the file type's first internal editor. Otherwise an external editor from the
        /// first related type marked default that has one replaces any external editor of the file
        /// type itself. When neither exists, the first external editor found among the remaining
        /// related types is used.
        /// </summary>
        private IFileEditor FindEditor(IFileProxy fileProxy)
        {
            IFileEditor editor = null;

            FileType fileType = FilesManager.Types.GetFileType(Path.GetExtension(fileProxy.Name), fileProxy.TypedData.ProtocolType);
            if (fileType != null)
            {
                //The file type has attaches editors
                if (fileType.RelatedEditors.Count > 0)
                {
                    editor = fileType.RelatedEditors[0];
                    //Find not external editor if it exists
                    foreach (IFileEditor e in fileType.RelatedEditors)
                    {
                        if (!e.IsExternal)
                        {
                            editor = e;
                            break;
                        }
                    }
                }

                //there are no normal editor
                if (editor == null || editor.IsExternal)
                {
                    foreach (RelatedFileType type in fileType.RelatedTypes)
                    {
                        FileType fileWithEdictors = type.RelatedType;
                        if (fileWithEdictors != null)
                        {
                            //Find default external editor
                            if (type.IsDefault)
                            {
                                foreach (IFileEditor e in fileWithEdictors.RelatedEditors)
                                {
                                    if (e.IsExternal)
                                    {
                                        editor = e;
                                        break;
                                    }
                                }

                                // When editor already holds the file type's own external editor,
                                // this breaks even if the default related type had none.
                                if (editor == null)
                                {
                                    continue;
                                }
                                else
                                {
                                    break;
                                }
                            }

                            // Find first external editor
                            if (editor == null)
                            {
                                foreach (IFileEditor e in fileWithEdictors.RelatedEditors)
                                {
                                    if (e.IsExternal)
                                    {
                                        editor = e;
                                        break;
                                    }
                                }
                            }
                        }
                    }
                }

                // Tells the user no editor exists and returns null.
                if (editor == null)
                {
                    string message = string.Format("{0}.", LanguageResources.GetString("FileTypeHasNoEditors"));
                    StudioMessageBox.Show(message, LanguageResources.GetString("Information"),
                        MessageBoxButtons.OK, MessageBoxIcon.Information);

                }

            }
            else
            {
                // No file type matches both the extension and ProxyA's or ProxyB's protocol, so
                // null is returned after the message.
                string message = string.Format("{0}.", LanguageResources.GetString("FileTypeIsNotDefinedInStudio"));
                StudioMessageBox.Show(message, LanguageResources.GetString("Information"),
                    MessageBoxButtons.OK, MessageBoxIcon.Information);
            }

            return editor;

        }

    }
}
