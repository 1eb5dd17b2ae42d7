/*
 * Adds to a file proxy the full path of its data model, taken either from a SourceDataModel file
 * in an ancestor folder or from the nearest DataDevice ancestor.
 */
using Melrovex.Globalization;
using Studio.Data.Model;
using Studio.Data.Model.Configuration;
namespace Studio.Data.Library
{
	public abstract class AbstractSettingsFileProxy : AbstractFileProxy
	{
		[GlobalizedCategory("GeneralInformation"), GlobalizedDisplayName("DataModelFile"), GlobalizedDescription("DataModelFile")]
		public virtual string DataModelFullPath
		{
			get
			{
				string result;
				if (base.TypedData != null)
				{
					DataDevice firstParentByType = base.TypedData.GetFirstParentByType<DataDevice>();
					DataFileFolder x = base.TypedData.Parent as DataFileFolder;
					string text = string.Empty;
					if (firstParentByType != null && firstParentByType.ProtocolType == 3)
					{
						text = this.GetLocalDataModelPath();
					}
					if (firstParentByType != null && x != null && x.FolderTypeId == 1)
					{
						if (!string.IsNullOrEmpty(text))
						{
							result = text;
							return result;
						}
						result = firstParentByType.DataModelFullPath;
						return result;
					}
					else
					{
						result = null;
					}
				}
				else
				{
					result = LanguageResources.GetString("Unknown");
				}
				return result;
			}
		}
		protected AbstractSettingsFileProxy(DataFile element) : base(element)
		{
		}
		private string GetLocalDataModelPath()
		{
			string result = string.Empty;
			if (base.TypedData == null)
			{
				result = string.Empty;
			}
			else
			{
				DataFileFolder dataFileFolder = base.TypedData.GetFirstParentByType<DataFileFolder>();
				// When there is no DataFileFolder ancestor, the folder is null and the result
				// stays empty.
				if (dataFileFolder != null && dataFileFolder.FolderTypeId == 1)
				{
					// If the folder holds several SourceDataModel files, the last one in element
					// order wins; each element is cast to DataFile.
					foreach (DataFile dataFile in dataFileFolder.Elements)
					{
						if (dataFile.DataFileType == DataFileType.SourceDataModel)
						{
							result = FileUtilities.GetFullPath(dataFile);
						}
					}
				}
			}
			return result;
		}
	}
}
