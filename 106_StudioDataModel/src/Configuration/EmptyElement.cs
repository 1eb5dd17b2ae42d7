using System;

namespace Studio.Data.Model.Configuration
{
    /// <summary>
    /// Represents an empty element.
    /// </summary>
    public class EmptyElement : AbstractElement
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="EmptyElement"/> class.
        /// </summary>
        /// <param name="parent">The parent of the element.</param>
        public EmptyElement(IElement parent)
            : base(parent)
        {
            // An empty element never holds children; every instance shares the single empty
            // collection.
            Elements = EmptyCollection.Instance;
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="EmptyElement"/> class.
        /// </summary>
        public EmptyElement()
            : this(null)
        {
        }

        /// <summary>
        /// Accepts the specified visitor.
        /// </summary>
        /// <param name="visitor">The visitor.</param>
        public override void Accept(IVisitor visitor)
        {
            // Visiting an empty element always throws, so callers must not pass it to visitors.
            throw new NotSupportedException();
        }

        /// <summary>
        /// Clones this object.
        /// </summary>
        /// <returns>
        /// A copy of this object.
        /// </returns>
        public override object Clone()
        {
            // The clone keeps the same parent and has no state of its own to copy.
            return new EmptyElement(Parent);
        }
    }
}
