using System;

namespace Studio.Data.Model.Events
{
    /// <summary>
    /// Represents an UpdateOperationEventArgs.
    /// </summary>
    public class UpdateOperationEventArgs : EventArgs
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
        /// Gets the element shadow.
        /// </summary>
        /// <value>The element shadow.</value>
        public IElement ElementShadow
        {
            get;
            private set;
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
        /// Initializes a new instance of the <see cref="UpdateOperationEventArgs"/> class.
        /// </summary>
        /// <param name="elementShadow">The element shadow.</param>
        /// <param name="element">The element.</param>
        public UpdateOperationEventArgs(IElement elementShadow, IElement element)
        {
            // Both elements are stored as given, with no null check. The shadow is kept apart from
            // the element itself.
            this.Element = element;
            this.ElementShadow = elementShadow;
        }
    }
}
