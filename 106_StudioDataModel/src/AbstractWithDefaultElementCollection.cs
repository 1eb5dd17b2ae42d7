/*
 * Element collection that reports its default: DefaultElement scans the read-only view in order
 * and returns the first element implementing IIsDefault whose IsDefault is true, or null if none
 * qualifies.
 */
namespace Studio.Data.Model
{
	#region NamespaceImports
	#endregion

	public abstract class AbstractWithDefaultElementCollection : AbstractElementCollection, IHasDefault
	{
		#region Constructors
		protected AbstractWithDefaultElementCollection() : base() {}
		protected AbstractWithDefaultElementCollection(IElement parent) : base(parent) {}
		#endregion

		#region Public Properties
		public IElement DefaultElement
		{
			get
			{
				foreach (IElement element in this.AsReadOnly)
				{
					IIsDefault test = element as IIsDefault;

					if (test != null && test.IsDefault)
					{
						return element;
					}
				}

				return null;
			}
		}
		#endregion
	}
}
