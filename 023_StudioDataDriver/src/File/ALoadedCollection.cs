namespace Studio.Data.Driver.File
{
	using System.Diagnostics.CodeAnalysis;
	using System.Collections.ObjectModel;
	using System.Reflection;
	using System.Threading;

	/// <summary>
	/// A Generic Loaded Collection to be used by all the Data Driver classes
	/// </summary>
	[DefaultMember("Item")]
	public abstract class ALoadedCollection<TItem> : KeyedCollection<string, TItem> where TItem : ANamedClass
	{
		/// <summary>
		/// A boolean variable to define whether the Collection has been loaded or not
		/// </summary>
		bool m_bLoaded;

		/// <summary>
		/// Loads the Collection
		/// </summary>
		protected abstract bool LoadCollection();

		/// <summary>
		/// Loaded member in order to be used by the subclasses 
		/// </summary>
		protected bool Loaded
		{
			// Subclasses set this flag from their own loading code; the public Load methods never
			// set it themselves.
			get { return this.m_bLoaded; }
			set { this.m_bLoaded = value;}
		}

		/// <summary>
		/// Property for indicating if the collection is already loaded
		/// </summary>
		public bool IsLoaded
		{
			// Reports false, not the real flag, while another thread holds the lock, for example
			// during a load in progress.
			get
			{
				// TryEnter does not wait, so a caller polling this property is never blocked by a
				// long LoadCollection.
				if (Monitor.TryEnter(this))
				{
					bool eTmp = this.Loaded;
					Monitor.Exit(this);
					return eTmp;
				}

				return false;
			}
			
			// The assignment is silently dropped if another thread holds the lock at that moment.
			set
			{
				if (Monitor.TryEnter(this))
				{
					this.Loaded = value;
					Monitor.Exit(this);
				}
			}
		}

		/// <summary>
		/// Constructor
		/// </summary>
		protected ALoadedCollection()
		{
			this.m_bLoaded = false;
		}


		#region Core Members

		/// <summary>
		/// Method GetKeyForItem, must return the key of the selected item. Cannot be null.
		/// </summary>
		protected override string GetKeyForItem(TItem item)
		{
			//We do not need to deliver undefined Key into Collection
			return item.Key;
		}

		/// <summary>
		/// API method to load the collection. Mind that if the collection is already loaded it will
		/// return true without executing the code once again.
		/// </summary>
		/// <returns>True for load success and false otherwise</returns>
		public bool Load()
		{
			// Skips the load only when the flag reads true. A busy lock also reads as false, so
			// the caller then waits on Enter below.
			if (!this.IsLoaded)
			{
				Monitor.Enter(this);
				bool bRetVal;
				try
				{
					// Any result from LoadCollection is passed back unchanged. Marking the collection
					// as loaded is left to the override.
					bRetVal = this.LoadCollection();
				}
				finally
				{
					Monitor.Exit(this);
				}
                return bRetVal;
			}
            else
            {
                return true;
            }
		}

		/// <summary>
		/// API method to force the collection to be loaded.
		/// </summary>
		/// <returns>True for load success and false otherwise</returns>
		public bool LoadForce()
		{
			// Clearing the flag first means IsLoaded reads false even if the reload fails. The
			// write is skipped if another thread holds the lock.
			this.IsLoaded = false;
            Monitor.Enter(this);
			bool bOperationResult;
			try
			{
				bOperationResult = this.LoadCollection();
			}
			finally
			{
				Monitor.Exit(this);
			}
            return bOperationResult;
		}

		#endregion Core Members
	}
}
