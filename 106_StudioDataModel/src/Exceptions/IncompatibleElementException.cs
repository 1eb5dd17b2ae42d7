namespace Studio.Data.Model.Exceptions
{
	using System;

	/// <summary>
	///	Thrown when an element is incompatible with a collection.
	/// </summary>
	[Serializable]
	public class IncompatibleElementException : Exception
	{
		#region Public Properties
		/// <summary>
		///	Contains the incompatible element.
		/// </summary>
		public IElement Element { get; private set; }

		/// <summary>
		/// The collection is typed as IElement, not as a collection interface.
		/// </summary>
		public IElement Collection { get; private set; }
		#endregion

		#region Constructors
		/// <summary>
		/// Stores both the collection and the element that was rejected.
		/// </summary>
		public IncompatibleElementException(IElement collection, IElement element) : base ("Element is incomatible with specified collection")
		{
			Collection = collection;
			Element = element;
		}
		#endregion
	}
}
