namespace Studio.Data.Model.Configuration
{
	/// <summary>
	/// Represents an ACDefaultLevel.
	/// </summary>
	public class ACDefaultLevel : AbstractDatabaseElement
	{
		/// <summary>
		/// Initializes a new instance of the <see cref="ACDefaultLevel"/> class.
		/// </summary>
		/// <param name="id">The id.</param>
		/// <param name="name">The name.</param>
		/// <param name="description">The description.</param>
		/// <param name="parent">The parent.</param>
		public ACDefaultLevel(long id, string name, string description, IElement parent)
			: base(id, name, description, parent)
		{
            // Default levels share the single empty collection and cannot hold children.
            this.Elements = EmptyCollection.Instance;
		}
		
		/// <summary>
		/// Initializes a new instance of the <see cref="ACDefaultLevel"/> class.
		/// </summary>
		/// <param name="id">The id.</param>
		public ACDefaultLevel(long id)
			: this(id, string.Empty, string.Empty, null)
		{
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="ACDefaultLevel"/> class.
		/// </summary>
		/// <param name="id">The id.</param>
		/// <param name="parent">The parent.</param>
		public ACDefaultLevel(long id, IElement parent)
			: this(id, string.Empty, string.Empty, parent)
		{
		}
		
		/// <summary>
		/// Initializes a new instance of the <see cref="ACDefaultLevel"/> class.
		/// </summary>
		/// <param name="id">The id.</param>
		/// <param name="parent">The parent.</param>
		public ACDefaultLevel(long id, string name, IElement parent)
			: this(id, name, string.Empty, parent)
		{
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="ACDefaultLevel"/> class.
		/// </summary>
		public ACDefaultLevel()
			: this(-1, string.Empty, string.Empty, null)
		{
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="ACDefaultLevel"/> class.
		/// </summary>
		/// <param name="parent">The parent.</param>
		public ACDefaultLevel(IElement parent)
			: this(-1, string.Empty, string.Empty, parent)
		{
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="ACDefaultLevel"/> class.
		/// </summary>
		/// <param name="parent">The parent.</param>
		public ACDefaultLevel(string name, IElement parent)
			: this(-1, name, string.Empty, parent)
		{
		}
		
		/// <summary>
		/// Accepts the specified visitor.
		/// </summary>
		/// <param name="visitor">The visitor.</param>
		public override void Accept(IVisitor visitor)
		{
			if (visitor != null)
			{
				visitor.VisitACDefaultLevel(this);
			}
		}

		/// <summary>
		/// Clones this instance.
		/// </summary>
		/// <returns>A clone.</returns>
		public override object Clone()
		{
			// The clone keeps the same database id and parent, so it refers to the same record and
			// tree position.
			return new ACDefaultLevel(
				this.DatabaseId,
				this.Name,
				this.Description,
				this.Parent);
		}
	}
}
