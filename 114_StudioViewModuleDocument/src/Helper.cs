using System;
using System.Linq;
using Studio.Data.Facade;
using Studio.Data.Library;
using Studio.Data.Model;
using Studio.Data.Model.Configuration;

namespace Studio.View.Module.Document
{
	/// <summary>
	/// Helper class
	/// </summary>
	public class Helper
	{
		/// <summary>
		/// From the device node find the folder that contains the datamodel files and
		/// return the path of its first datamodel file
		/// </summary>
		/// <param name="facade">the facade</param>
		/// <param name="dataDevice">The device</param>
		/// <returns>The path of the datamodel file, or an empty string</returns>
		public static String GetLocalDatamodelPath(IDataFacade facade, DataDevice dataDevice)
		{
			// Stays empty when there is no Dmd folder, no data model file, or the file has no
			// IFileProxy.
			string result = string.Empty;
			var dataFile = dataDevice.GetAllChildrenByType<DataFileFolder>().Where(x => x.FolderTypeId == (Int32)FileFolderEnum.DATA_MODEL).FirstOrDefault();

			if (dataFile != null && dataFile.Elements != null)
			{
				// Stops at the first data model file, even when it has no proxy, so later data
				// model files are never tried.
				foreach (DataFile file in dataFile.Elements)
					if (file.DataFileType == DataFileType.DataModel)
					{
						IFileProxy fileProxy = facade.Proxies[file] as IFileProxy;
						if (fileProxy != null)
							result = fileProxy.Path;
						break;
					}
			}

			return result;
		}
	
		/// <summary>
		/// The folder the device's telegrams are recorded in: its log folder, or an empty string
		/// when it has none.
		/// </summary>
		/// <param name="facade">the facade</param>
		/// <param name="dataDevice">The device</param>
		/// <returns>The path of the log folder, or an empty string</returns>
		public static String GetTelegramDirectory(IDataFacade facade, DataDevice dataDevice)
		{
			if (dataDevice == null)
				return string.Empty;

			var logFolder = dataDevice.GetAllChildrenByType<DataFileFolder>().Where(x => x.FolderTypeId == (Int32)FileFolderEnum.Log).FirstOrDefault();
			IFileFolderProxy folderProxy = logFolder == null ? null : facade.Proxies[logFolder] as IFileFolderProxy;
			return folderProxy == null ? string.Empty : folderProxy.Path;
		}
}
}
