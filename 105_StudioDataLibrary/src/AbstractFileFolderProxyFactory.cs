/*
 * Base for folder proxy factories: SupportedType is the DataFileFolder type name, which subclasses
 * extend with a number, and Create is left to them.
 */
using Studio.Data.Model;
using Studio.Data.Model.Configuration;
namespace Studio.Data.Library
{
	public abstract class AbstractFileFolderProxyFactory : IElementProxyFactory
	{
		public virtual string SupportedType
		{
			get
			{
				return typeof(DataFileFolder).ToString();
			}
		}
		public abstract IElementProxy Create(IElement element);
		protected AbstractFileFolderProxyFactory()
		{
		}
	}
}
