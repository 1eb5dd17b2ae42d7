/*
 * Creates an Iec61850Ed2FileProxy only for a DataFile whose direct parent is a DataFileFolder with
 * FolderTypeId 14; every other element gives null. SupportedType is the DataFile type name
 * followed by ",14".
 */
using Studio.Data.Model;
using Studio.Data.Model.Configuration;
namespace Studio.Data.Library
{
	public class Iec61850Ed2FileProxyFactory : IElementProxyFactory
	{
		public virtual IElementProxy Create(IElement element)
		{
			DataFile dataFile = element as DataFile;
			if (dataFile != null)
			{
				DataFileFolder dataFileFolder = dataFile.Parent as DataFileFolder;
				if (dataFileFolder != null && dataFileFolder.FolderTypeId == 14)
				{
					return new Iec61850Ed2FileProxy(dataFile);
				}
			}
			return null;
		}
		public virtual string SupportedType
		{
			get
			{
				return string.Format("{0},{1}", typeof(DataFile).ToString(), 14);
			}
		}
	}
}
