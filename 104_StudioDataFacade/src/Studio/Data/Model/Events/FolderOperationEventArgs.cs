/*
 * Holds the data for a file-folder operation. It passes the folder proxy, the operation kind and a
 * reporter to handlers, and lets them hand back the background operations they started along with
 * a result, an error message and processed or canceled flags.
 */
using Melrovex.Common;
using Studio.Data.Facade;
using System.Collections.Generic;
using System.Linq;
using Library = Studio.Data.Library;

namespace Studio.Data.Model.Events
{
	public class FolderOperationEventArgs: EventArgs<Library.IFileFolderProxy>
	{
		#region Fields

		/// <summary>
		/// Exposed only through Workers, which returns a snapshot array, so callers change the set
		/// only via AddWorker and RemoveWorkers.
		/// </summary>
		private readonly List<IBackgroundOperation> mWorkers = new List<IBackgroundOperation>();

		#endregion Fields

		#region Properties

		public IBackgroundOperation[] Workers
		{
			get { return mWorkers.ToArray(); }
		}

		public bool SupportProgress { get; set; }

		public bool ConnectionSupportOutside { get; set; }


		public int Result { get; set; }

		public IOperationReporter Reporter { get; set; }

		public Library.FileFolderOperationEnum Operation { get; set; }

		public bool Processed { get; set; }

		public bool Canceled { get; set; }

		public Library.IFileFolderProxy Folder
		{
			get { return Content; }
			set { Content = value; }
		}

		public Dictionary<string, object> Params { get; set; }

		public string ErrorMessage { get; set; }

		#endregion Properties

		#region Constructor
		public FolderOperationEventArgs(
			Library.IFileFolderProxy folderProxy,
			Library.FileFolderOperationEnum operation,
			IOperationReporter reporter
			)
			: base (folderProxy)
		{
			// Progress is supported and outside connection support is off by default; Params,
			// Result and ErrorMessage stay at their default values.
			this.ConnectionSupportOutside = false;

			this.Operation = operation;
			this.Reporter = reporter;
			this.SupportProgress = true;
		}
		#endregion Constructor
		#region IWorkerOperation Methods

		public void AddWorker(IBackgroundOperation worker)
		{
			// Null workers are dropped, but the same worker can be added twice.
			if (worker == null)
				return;
			mWorkers.Add(worker);
		}

		public void RemoveWorkers()
		{
			mWorkers.Clear();
		}
		#endregion IWorkerOperation Methods
	}
}
