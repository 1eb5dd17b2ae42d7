namespace Studio.Data.Driver.File
{
	using System;

	/// <summary>
	/// Summary description for Driver RelayType Class.
	/// </summary>
	public abstract class ARelayType : ANamedClass, IDisposable
	{
		#region Fields

		/// <summary>
		/// Collection that will contain all the Models of the Relay Type
		/// </summary>
		protected ARelayModelCollection m_pModelsCollection;

		/// <summary>
		/// Optional string that keeps the description of a ARelayType object if such is avsailable
		/// </summary>
		protected string m_strDescription;

		#endregion Fields

		#region Properties

        /// <summary>
        /// Returns the interface that contains the Relay Models
        /// </summary>
        public ARelayModelCollection Models
        {
            // Null after Dispose. The concrete relay type must create the collection.
            get { return this.m_pModelsCollection; }
        }

		/// <summary>
		/// Public member. Get/Set the description of the relay type if such is available
		/// </summary>
		public string OptionalDescription
		{
			// May be null; nothing in this class assigns it except the setter.
			get { return this.m_strDescription; }
			set { this.m_strDescription = value; }
		}

		/// <summary>
		/// Property that must return the type of protocol for the concrete Relay Type
		/// </summary>
		public abstract int ProtocolType { get; }

		#endregion Properties

		/// <summary>
		/// Tidies up the memory cell that is allocated when object is created
		/// </summary>
		private void CleanUp()
		{
			// Needs the collection to be set, so a second Dispose, or one with no models created,
			// throws here.
			this.m_pModelsCollection.Clear();
			this.m_pModelsCollection = null;
		}

		#region IDisposable Implementation

		/// <summary>
		/// Disposes internal references
		/// </summary>
		/// <param name="bDisposing">Disposing identification</param>
		protected virtual void Dispose(bool bDisposing)
		{
			if (bDisposing)
			{
				this.CleanUp();
			}
		}

		/// <summary>
		/// IDisposable Implementation
		/// </summary>
		public void Dispose()
		{
			// Disposal clears the models but leaves the description untouched.
			Dispose(true);
			GC.SuppressFinalize(this);
		}

		#endregion IDisposable Implementation
	}
}
