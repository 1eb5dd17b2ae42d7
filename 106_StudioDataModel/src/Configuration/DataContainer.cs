namespace Studio.Data.Model.Configuration
{
    /// <summary>
    /// Represents a container
    /// </summary>
    public class DataContainer : AbstractElement
    {
        public DataContainer(string name, string description)
            : base(name, description, null)
        {
            // A container has no parent, and its collection takes a single storage.
            this.Elements = new DataContainerElements(this);
        }

        public DataContainer()
            : this(string.Empty, string.Empty)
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
                visitor.VisitContainer(this);
            }
        }

        /// <summary>
        /// Clones this instance.
        /// </summary>
        /// <returns>A clone.</returns>
        public override object Clone()
        {
            // The clone has only the name and description, and an empty collection.
            return new DataContainer(
                this.Name,
                this.Description);
        }
    }
}
