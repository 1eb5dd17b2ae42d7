/*
 * Event arguments carrying an optional error type with result and canceled flags; the constructors
 * chain so omitted values default to null data and false flags.
 */
using Melrovex.Common;

namespace TORVATRA.MVP
{
	internal class OperationCompletedEventArgs : System.EventArgs
	{
		private bool mResult;
		private bool mCanceled;
		private ServiceMessageErrorType? mData;

		public ServiceMessageErrorType? Data { get { return mData; } }

		public bool Result { get { return mResult; } set { mResult = value; } }

		public bool Canceled { get { return mCanceled; } set { mCanceled = value; } }

		/// <summary>
		/// Runs the two-argument constructor first, then sets the canceled flag.
		/// </summary>
		public OperationCompletedEventArgs(ServiceMessageErrorType? data, bool result, bool canceled) : this(data, result)
		{
			mCanceled = canceled;
		}

		public OperationCompletedEventArgs(ServiceMessageErrorType? data, bool result)
		{
			mData = data;
			mResult = result;
		}

		public OperationCompletedEventArgs(ServiceMessageErrorType? data) : this(data, false)
		{
		}

		public OperationCompletedEventArgs() : this(null, false)
		{
		}
	}
}
