namespace Studio.Data.Model.Exceptions
{
    using System;

    /// <summary>
    ///	Thrown when an element has an unknown type.
    /// </summary>
    [Serializable]
    public class UnknownElementException : Exception
    {
        #region Public Properties
        /// <summary>
        ///	Contains the element of unknown type.
        /// </summary>
        public object Element { get; private set; }
        #endregion

        #region Constructors
        /// <summary>
        /// Keeps the element of unknown type, which may be any object, for the handler to inspect.
        /// </summary>
        public UnknownElementException(object element) : base ("Unknown element type.")
        {
            Element = element;
        }
        #endregion
    }
}
