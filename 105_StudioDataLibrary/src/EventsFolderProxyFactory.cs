/*
 * Wraps any DataFileFolder in an EventsFolderProxy and returns null for any other element.
 * SupportedType is the DataFileFolder type name followed by ",3".
 */
using Studio.Data.Model;
using Studio.Data.Model.Configuration;
namespace Studio.Data.Library
{
	public class EventsFolderProxyFactory : AbstractFileFolderProxyFactory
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
				result = new EventsFolderProxy(dataFileFolder);
			}
			return result;
		}
		public override string SupportedType
		{
			get
			{
				return string.Format("{0},{1}", base.SupportedType, 3);
			}
		}
	}
}
