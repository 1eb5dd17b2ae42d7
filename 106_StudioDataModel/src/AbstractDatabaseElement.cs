/*
 * Base for model elements that carry a numeric database id next to the name, description and
 * parent kept by the base class. Every constructor chains to the four-argument one, which passes
 * those three to the base and then stores the id.
 */
namespace Studio.Data.Model
{
	#region NamespaceImports
	#endregion

	public abstract class AbstractDatabaseElement : AbstractElement, IDatabaseElement
	{
        #region Public Properties
        private long databaseId = 0;
		/// <summary>
		/// Virtual, so subclasses may override it; the field's 0 initializer is always overwritten
		/// by the constructor.
		/// </summary>
		public virtual long DatabaseId
		{
			get { return databaseId; }
            set { databaseId = value; }
		}
		#endregion

		#region Constructors
		protected AbstractDatabaseElement (long id, string name, string description, IElement parent) : base (name, description, parent)
		{
            databaseId = id;
		}

		protected AbstractDatabaseElement(long id) : this (id, string.Empty, string.Empty, null) {}
		protected AbstractDatabaseElement(long id, IElement parent) : this (id, string.Empty, string.Empty, parent) {}
		protected AbstractDatabaseElement (long id, string name, IElement parent) : this (id, name, string.Empty, parent) {}
		#endregion
		
		#region Destructors
		protected override void Dispose(bool disposing)
		{
			base.Dispose(disposing);
		}
		#endregion
	}
}
