namespace Studio.Data.Driver.File
{
	using System;
	using System.ComponentModel;

	/// <summary>
	/// Summary description for Driver AModel Class.
	/// </summary>
	public class ARelayModel : ANamedClass, IDisposable
	{
		#region Fields

		/// <summary>
		/// Collection that will contain all the Languages of the model
		/// </summary>
		protected ALangDescCollection m_pLanguagesCollection;

		/// <summary>
		/// Parent of the collection instance
		/// </summary>
		protected ARelayType m_pParent;

		#endregion Fields

		/// <summary>
		/// A model of the given relay type.
		/// </summary>
		protected ARelayModel(ARelayType pParent)
		{
			this.m_pParent = pParent;
		}

		#region Properties

        /// <summary>
        /// Returns the interface that contains the Model languages
        /// </summary>
		[Browsable(false)]
        public ALangDescCollection Languages
        {
            // Null after Dispose. Subclasses are expected to assign the field.
            get { return this.m_pLanguagesCollection; }
        }

		/// <summary>
		/// Property for the parent of the object. (late binding pattern).
		/// </summary>
		public virtual ARelayType Parent
		{
			get { return this.m_pParent; }
		}

		#endregion Properties

		/// <summary>
		/// Tidies up the memory cell that is allocated when object is created
		/// </summary>
		private void CleanUp()
		{
			// Throws NullReferenceException if no collection was ever assigned or Dispose is
			// called twice. The Clear runs before the reference is dropped.
			this.m_pLanguagesCollection.Clear();
			this.m_pLanguagesCollection = null;
			this.m_pParent = null;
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
			// Calling Dispose a second time reaches CleanUp with a null collection.
			Dispose(true);
			GC.SuppressFinalize(this);
		}

		#endregion IDisposable Implementation
	}
}
