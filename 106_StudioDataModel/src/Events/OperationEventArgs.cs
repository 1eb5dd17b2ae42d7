using Melrovex.Common;

namespace Studio.Data.Model.Events
{
    /// <summary>
    /// Represents an OperationEventArgs.
    /// </summary>
    public class OperationEventArgs : EventArgs<IElement>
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
        /// Initializes a new instance of the <see cref="OperationEventArgs"/> class.
        /// </summary>
        /// <param name="element">The element.</param>
        public OperationEventArgs(IElement element)
            : base(element)
        {

        }
    }
}
