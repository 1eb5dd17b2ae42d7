namespace Studio.Data.Facade.DevicesList.Utilities
{
	/// <summary>
    /// Represents the current status of a performed operation.
	/// </summary>
	public class OperationStatus
	{
		/// <summary>
		/// Represents the state of a performed operation.
		/// </summary>
		public enum Status
		{
			Unknown = 0,
			InProgress,
			Canceled, // for use when the user needs to stop the performed operation
			Aborted
		}

		private Status statusFlag;

		public OperationStatus()
		{
			// A new status starts in progress, so work may continue until Cancel or Break.
			this.statusFlag = Status.InProgress;
		}

		/// <summary>
		/// It is used to query if the performed operation can continue or not.
		/// If it is in the process to NOT be canceled/aborted an appropriate 
		/// Break/Cancel method can be called.
		/// </summary>
		public bool CanContinue
		{
			get
			{
				// Both Cancel and Break stop continuation; only InProgress continues, and nothing
				// here returns to it.
				return (this.statusFlag == Status.InProgress);
			}
		}

		/// <summary>
		/// It is used to instruct the performed operation
		/// that it has to cancel (means that the user has asked to do it but the
		/// system can do it)
		/// </summary>
		public void Cancel()
		{
			this.statusFlag = Status.Canceled;
		}

		/// <summary>
		/// It is used to instruct the performed operation
		/// that it has to break out (means that the system really need to exit this operation)
		/// </summary>
		public void Break()
		{
			this.statusFlag = Status.Aborted;
		}
	}
}
