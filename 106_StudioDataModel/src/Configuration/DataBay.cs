/*
 * Bay element of the configuration tree. Every constructor funnels into the four-argument one,
 * which fills id, name, description and parent through the base class and gives the bay a
 * DataBayElements collection whose visitor decides which children fit. Constructors without an id
 * use -1. Accept dispatches to the visitor's bay method, and Level reports the bay tier.
 */
namespace Studio.Data.Model.Configuration
{
    /// <summary>
    /// Represents the DataBay.
    /// </summary>
    public class DataBay : AbstractDatabaseElement
    {
        public DataBay(long id, string name, string description, IElement parent)
            : base(id, name, description, parent)
        {
            // The new collection is handed this bay as its owner, so each bay gets its own child
            // collection.
            this.Elements = new DataBayElements(this);
        }

        public DataBay(long id)
            : this(id, string.Empty, string.Empty, null)
        {
        }

        public DataBay(long id, IElement parent)
            : this(id, string.Empty, string.Empty, parent)
        {
        }

        public DataBay(long id, string name, IElement parent)
            : this(id, name, string.Empty, parent)
        {
        }

        public DataBay()
            : this(-1, string.Empty, string.Empty, null)
        {
        }

        public DataBay(IElement parent)
            : this(-1, string.Empty, string.Empty, parent)
        {
        }

        public DataBay(string name, IElement parent)
            : this(-1, name, string.Empty, parent)
        {
        }

        #region Public Methods

        /// <summary>
        /// Accepts the specified visitor.
        /// </summary>
        /// <param name="visitor">The visitor.</param>
        public override void Accept(IVisitor visitor)
        {
            if (visitor != null)
            {
                visitor.VisitBay(this);
            }
        }

        /// <summary>
        /// Clones this instance.
        /// </summary>
        /// <returns>A clone.</returns>
        public override object Clone()
        {
            // Copies only id, name, description and parent; the constructor gives the clone a
            // fresh DataBayElements instead of sharing the source's collection.
            return new DataBay(
                this.DatabaseId,
                this.Name,
                this.Description,
                this.Parent);
        }

        public override SystemStructureLevelEnum Level
        {
            get
            {
                return SystemStructureLevelEnum.Bay;
            }
        }
        
        #endregion
    }
}
