/*
 * Wraps any DataFileFolder in an IEC61850Ed2FolderProxy and returns null for any other element.
 * SupportedType is the DataFileFolder type name followed by ",14".
 */
using Studio.Data.Model;
using Studio.Data.Model.Configuration;
namespace Studio.Data.Library
{
	public class IEC61850Ed2FolderProxyFactory : AbstractFileFolderProxyFactory
	{
		public override IElementProxy Create(IElement element)
		{
			DataFileFolder dataFileFolder = element as DataFileFolder;
			IElementProxy result;
			if (dataFileFolder == null)
			{
				result = null;
			}
			else
			{
				result = new IEC61850Ed2FolderProxy(dataFileFolder);
			}
			return result;
		}
		public override string SupportedType
		{
			get
			{
				return string.Format("{0},{1}", base.SupportedType, 14);
			}
		}
	}
}
