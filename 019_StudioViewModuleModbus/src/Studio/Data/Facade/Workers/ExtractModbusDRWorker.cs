using Studio.Data.Driver;
using Studio.Data.Driver.File;
using Studio.Data.Driver.File.Modbus;
using Studio.Data.Facade.FilesManagement;
using Studio.Data.Library;
using Studio.Data.Library.Container;
using Studio.Data.Model.Configuration;
using Studio.Logger;
using System.ComponentModel;


namespace Studio.Data.Facade.Workers
{
	/// <summary>
	/// Modbus variant of the disturbance-record extraction worker, using an AModbusDRFile to fetch
	/// the record list from the relay.
	/// </summary>
	public class ExtractModbusDRWorker : ExtractDRWorker
	{
		/// <summary>
		/// OK is -10 and not 0, so InitialValue (0) tells apart a worker whose list load never ran.
		/// </summary>
		public enum ExtractModbusDRWorkerErrorEnum
		{
			InitialValue = 0,
			NotSupported = 1,
			EquipmentProblem = -8,
			NoRelayConnected = -11,
			OK = -10,
		}
		
		/// <summary>
		/// Set by OnLoadList and read in OnRunWorkerCompleted to choose the status message shown to
		/// the user.
		/// </summary>
		private ExtractModbusDRWorkerErrorEnum	mErrorCode;

		public ExtractModbusDRWorker(string resultPath, IDataFacade facade, DataDevice device
			, IFileFolderProxy folderProxy, FilesManagement.IFilesManager filesManager)
		    :base(resultPath, facade, device, folderProxy, filesManager)
		{
			// The file object is owned by this worker and is released in Dispose.
			mFile = new AModbusDRFile();
			mFile.ProgressChanged += new System.EventHandler<AProgressMonitorEventArgs>(OnFileProgressChanged);
			// Map refresh of the list to distance protection
			// user don't want select zone
			base.RefreshListAfterSave = false;
		}

		#region Implementation ----------------------

		protected override void Dispose(bool disposing)
		{
			try
			{
				if (disposing)
				{
					if (mFile != null)
						mFile.Dispose();
					mFile = null;
				}
			}
			finally
			{
				base.Dispose(disposing);
			}
		}
	
		/// <summary>
		/// This method download the complete directory of the relay
		/// </summary>
		/// <returns></returns>
		protected override bool OnLoadList()
		{
			// Clears any earlier cancel request so a worker that is reused can download again.
			mFile.ResetCancel();
			// Mise √† jour du fichier avec les informations pr√©sentes dans le worker
			mFile.FilePath = ".";
			mFile.FileName = "drlist.dat";
			if (mDevice != null)
				mFile.ModelID = mDevice.ModelIdAsInt32;
			try
			{
				// Si l'outil ne support pas le relais on sort rapidement
				if (!mFile.IsFileSupported())
				{
					// The codes -11 and -8 match NoRelayConnected and EquipmentProblem; any other
					// failure code is reported as NotSupported.
					int serverResults = mFile.ErrorCode;
					switch (serverResults)
					{
						case -11:
							mErrorCode = ExtractModbusDRWorkerErrorEnum.NoRelayConnected;
							break;
						case -8:
							mErrorCode = ExtractModbusDRWorkerErrorEnum.EquipmentProblem;
							break;
						default:
							mErrorCode = ExtractModbusDRWorkerErrorEnum.NotSupported;
							break;
					}
					return false;
				}
			}
			catch (System.Exception ex)
			{
				EventLogger.Instance.WriteException(ex);
			}
			// An exception thrown by IsFileSupported is only logged, and the download is still
			// tried after it.
			mErrorCode = ExtractModbusDRWorkerErrorEnum.OK;
			// Nous travaillons localement √† partir du fichier en m√©moire
			try
			{
				int serverResults = mFile.Download();
				// Only a result of 0 counts as success; any other value makes the list load fail.
				return (serverResults == 0);
			}
			catch (System.Exception ex)
			{
				EventLogger.Instance.WriteException(ex);
			}
			return false;
		}

		/// <summary>
		/// The record to save is the one the list loop or the dialog put in ContextObject.
		/// </summary>
		protected override IDisturbance GetSingleDRObject()
		{
			return ContextObject as IDisturbance;
		}

		#endregion

		protected override void OnRunWorkerCompleted(RunWorkerCompletedEventArgs e)
		{
			try
			{
				// NoRelayConnected and EquipmentProblem both map to a connection message. Every
				// other code, OK included, sets the unsupported-device id, and the base class
				// decides whether to show it.
				switch (mErrorCode)
				{
					// Le lien s‚Äôest mal pass√© pour une raison indetermin√©e
					case ExtractModbusDRWorkerErrorEnum.NoRelayConnected:
					case ExtractModbusDRWorkerErrorEnum.EquipmentProblem:
						StatusErrorId = "ConnectionProblem";
						break;
					// Le Relais ne supporte surement pas l'outil
					default:
						StatusErrorId = "ThisDeviceDoesNotSupportDisturbanceRecords";
						break;
				}
			}
			finally
			{
				base.OnRunWorkerCompleted(e);
			}
		}

		protected override string TitleToFileName(string name)
		{
			// Record titles can hold ':', '/' or '\', which are not valid in Windows file names,
			// so each is turned into '.'. For example "12:30/01" becomes "12.30.01".
			name = name.Replace(':', '.');
			name = name.Replace('/', '.');
			name = name.Replace('\\', '.');
			return name;
		}
	}
}
