/*
 * Wraps any DataFileFolder in a UserDataFolderProxy and returns null for any other element.
 * SupportedType is the DataFileFolder type name followed by ",21", formatted with the invariant
 * culture.
 */
using System.Globalization;
using Studio.Data.Model;
using Studio.Data.Model.Configuration;
namespace Studio.Data.Library
{
	public class UserDataFolderProxyFactory : AbstractFileFolderProxyFactory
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
				result = new UserDataFolderProxy(dataFileFolder);
			}
			return result;
		}
		public override string SupportedType
		{
			get
			{
				return string.Format(CultureInfo.InvariantCulture, "{0},{1}", base.SupportedType, 21);
			}
		}
	}
}
