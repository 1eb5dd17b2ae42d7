/*
 * Loads an events file on a background worker and hands the result to its view. Setting
 * FileWrapper hooks the wrapper's progress event, LoadData starts the worker, and WorkerRun reads
 * the file and stores success in e.Result. WorkerRunCompleted then either shows the data or an
 * error message. File progress is rescaled to a percentage and reaches the view through the
 * worker's progress event. OnClose unregisters the file proxy and cancels a running load.
 */
using System;
using System.ComponentModel;
using System.Windows.Forms;
using Melrovex.Globalization;
using Studio.Data.Driver.File;
using Studio.Data.Library;
using Studio.Logger;
using Studio.View.Library;

namespace Studio.View.Module.Document
{
	/// <summary>
	/// The presenter for the document views files
	/// </summary>
	public class DocumentEventsPresenter : GenericPresenter<IDocumentEventsView>
	{
		#region Attributes

		private BackgroundWorker mWorker;
		private EventsFile mFileWrapper;
		private IFileProxy mFileProxy;

		#endregion

		#region Properties

		public EventsFile FileWrapper
		{
			set
			{
				// Unhook the previous wrapper first so that only the current one forwards
				// progress.
				if (mFileWrapper != null)
					mFileWrapper.ProgressChanged -= OnWrapperProgressChanged;
				mFileWrapper = value;
				if (mFileWrapper != null)
					mFileWrapper.ProgressChanged += OnWrapperProgressChanged;
			}
			get
			{
				return mFileWrapper;
			}
		}

		private void OnWrapperProgressChanged(Object sender, AProgressMonitorEventArgs e)
		{
			OnFileProgressChanged(sender, e);
		}

		internal IFileProxy FileProxy
		{
			set
			{
				// Registration runs only when the proxy changes, so assigning the same proxy again
				// does not add it a second time.
				if (mFileProxy != value)
				{
					mFileProxy = value;
					FilesManager.OpenFiles.Add(FileProxy, ViewInstance as Form);
					DataFacade.BroadcastSelection();
				}
			}
			get
			{
				return mFileProxy;
			}
		}


		#endregion

		#region Constructor

		public DocumentEventsPresenter(IDocumentEventsView view)
			: base(view)
		{
			mWorker = new BackgroundWorker();
			mWorker.DoWork += WorkerRun;
			mWorker.RunWorkerCompleted += WorkerRunCompleted;
			mWorker.ProgressChanged += WorkerProgressChanged;
		}
		#endregion

		#region Methods

		/// <summary>
		/// Is the presenter currently busy?
		/// </summary>
		public Boolean IsBusy
		{
			get { return mWorker.IsBusy; }
		}


		public void LoadData()
		{
			mWorker.RunWorkerAsync();
		}

		protected override void Dispose(Boolean dispose)
		{
			try
			{
				if (dispose)
				{
					if (!mWorker.IsBusy && mFileWrapper != null)
						mFileWrapper.Dispose();
					mWorker.Dispose();
				}
			}
			finally
			{
				base.Dispose(dispose);
			}
		}
		#endregion

		#region WorkerEvents

		private void WorkerRun(Object sender, DoWorkEventArgs e)
		{
			// Progress reporting must be enabled before the read starts, or the ReportProgress
			// call in OnFileProgressChanged throws.
			mWorker.WorkerSupportsCancellation = true;
			mWorker.WorkerReportsProgress = true;
			ViewInstance.SetViewState(false, LanguageResources.GetString("Loading") + "...", false);
			try
			{
				// With no wrapper, e.Result stays false and WorkerRunCompleted reports that the
				// file cannot be read.
				e.Result = false;
				if (mFileWrapper != null)
				{
					Int32 error = mFileWrapper.Read();
					// A zero code from Read counts as success; any other code counts as failure.
					e.Result = (error == 0);
				}
			}
			catch (Exception ex)
			{
				EventLogger.Instance.WriteException(ex);
				e.Result = false;
			}

		}

		private void WorkerRunCompleted(object sender, RunWorkerCompletedEventArgs e)
		{
			if (ViewInstance != null)
			{
				bool result = (bool)e.Result;
				string message = string.Empty;
				if (result)
					ViewInstance.ShowData(mFileWrapper, FileWrapper.Description);
				else
					message = LanguageResources.GetString("CannotReadFile");
				ViewInstance.SetViewState(result, message, true);
			}
			else
			{
				// With no view left to show the data, the wrapper is released here.
				mFileWrapper.Dispose();
			}
		}

		private void WorkerProgressChanged(object sender, ProgressChangedEventArgs e)
		{
			ViewInstance.SetProgress(e.ProgressPercentage, 100);
		}

		private void OnFileProgressChanged(object sender, AProgressMonitorEventArgs e)
		{
			if (mWorker.IsBusy)
				mWorker.ReportProgress(e.ProgressCurrent * 100 / e.ProgressMax);
		}
		#endregion


		internal void OnClose()
		{
			if (FileProxy != null)
			{
				FilesManager.OpenFiles.Remove(FileProxy);
				DataFacade.BroadcastSelection();
			}

			if (mWorker.IsBusy)
				mWorker.CancelAsync();

		}

		internal void SelectRelatedElement()
		{
			// External proxies and a missing proxy leave the selection unchanged.
			if ((FileProxy is Studio.Data.Library.File.IExternalFileProxy) || (FileProxy == null))
				return;

			DataFacade.SelectedElement = FileProxy;
		}
	}
}
