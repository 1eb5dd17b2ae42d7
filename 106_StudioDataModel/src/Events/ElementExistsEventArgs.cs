using Melrovex.Common;
using Studio.Data.Model.Configuration;

namespace Studio.Data.Model.Events
{
    /// <summary>
    /// Represents an ElementExistsEventArgs.
    /// </summary>
    public class ElementExistsEventArgs : EventArgs<IElement>
    {
        /// <summary>
        /// Gets or sets a value indicating whether [canceled].
        /// </summary>
        /// <value><c>true</c> if [canceled]; otherwise, <c>false</c>.</value>
        public bool Canceled
        {
            get;
            set;
        }

        /// <summary>
        /// Gets the element.
        /// </summary>
        /// <value>The element.</value>
        public IElement Element
        {
            get;
            private set;
        }

        /// <summary>
        /// Gets or sets the name.
        /// </summary>
        /// <value>The name.</value>
        public string Name
        {
            get;
            set;
        }

        /// <summary>
        /// Gets or sets the description.
        /// </summary>
        /// <value>The description.</value>
        public string Description
        {
            get;
            set;
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="ElementExistsEventArgs"/> class.
        /// </summary>
        /// <param name="element">The element.</param>
        public ElementExistsEventArgs(IElement element)
            : base(element)
        {
            // A null element is still handed to the base arguments, but Element and Name stay
            // unset.
            if (element == null)
            {
                return;
            }

            this.Element = element;
            // Name starts as the element's name so a handler can change it without renaming the
            // element.
            this.Name = element.Name;
        }
    }
}
