namespace Studio.Data.Driver.File
{
	using System;

	/// <summary>
	/// This class represents a description object of the configuration file language
	/// </summary>
	public abstract class ALangDesc : ANamedClass, IDisposable
	{
		#region Fields

		/// <summary>
		/// ID of the Language description
		/// </summary>
		private int m_iID;

		/// <summary>
		/// Parent of the collection instance
		/// </summary>
		private ARelayModel m_pParent;

		#endregion

		/// <summary>
		/// A language of the given relay model.
		/// </summary>
		protected ALangDesc(ARelayModel pParent)
		{
			this.m_pParent = pParent;
		}
	
		#region Properties

        /// <summary>
        /// Property that returns header of the description file
        /// </summary>
        public abstract string HeaderDescription { get; }

		/// <summary>
		/// Property for the ID of the Language Description 
		/// </summary>
		public int ID
		{
			// Dispose sets this to -1, so -1 here means the description has already been cleaned
			// up.
			get { return this.m_iID;}
			set { this.m_iID = value;}
		}

		/// <summary>
		/// The name of the Data Model of the Language.
		/// 
		/// </summary>
		public virtual string DataModel
		{
			// The base returns an empty string. Subclasses that know the data model override it.
			get { return string.Empty; }
		}

		/// <summary>
        /// Property that returns the Data Model from the description file
		/// </summary>
		public abstract string DataModelSupplier { get; }

		/// <summary>
		/// The issue of the Relay Type Language
		/// </summary>
		public virtual string Issue
		{
			// Empty unless a subclass overrides it.
			get { return string.Empty; }
		}

		/// <summary>
		/// Property for the parent of the object. (late binding pattern).
		/// </summary>
		public virtual ARelayModel Parent
		{
			// Null after Dispose, and never assigned in this class, so it is null unless a
			// subclass sets the field.
			get { return this.m_pParent; }
		}

		#endregion Properties

		/// <summary>
		/// Handles the clean up of the object's memory cell
		/// </summary>
		private void CleanUp()
		{
			// Order does not matter here; each field is only reset and nothing is released.
			this.m_iID = -1;
			this.Name = null;
			this.m_pParent = null;
		}

		#region IDisposable Implementation

		/// <summary>
		/// Disposes internal references
		/// </summary>
		/// <param name="bDisposing">Disposing identification</param>
		protected virtual void Dispose(bool bDisposing)
		{
			// Only the explicit Dispose path cleans up. No finalizer is declared, so a call with
			// false does nothing.
			if (bDisposing)
			{
				CleanUp();
			}
		}

		/// <summary>
		/// IDisposable Implementation
		/// </summary>
		public void Dispose()
		{
			Dispose(true);
			// Stops the runtime from running a finalizer that a subclass might add.
			GC.SuppressFinalize(this);
		}

		#endregion IDisposable Implementation
	}
}
