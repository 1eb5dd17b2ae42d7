using Studio.Data.Model;
using Studio.Data.Library;
using Studio.Data.Model.Configuration;


namespace Studio.Data.Facade
{
	/// <summary>
	/// A single-slot clipboard: setting data replaces both format and data together, and reads
	/// succeed only when the requested format matches.
	/// </summary>
	public class InternalClipboard:IInternalClipboard
    {
        #region IInternalClipBoard Members

        /// <summary>
        /// Get the format of the CurrentData
        /// </summary>
        public InternalClipboardDataFormat CurrentFormat
        {
            get;
            private set;
        }

        /// <summary>
        /// Get the CurrentData.
        /// </summary>
        public object CurrentData
        {
            get;
            private set;
        }

        /// <summary>
        /// set the format and data to internalclipboard
        /// </summary>
        public void SetData(InternalClipboardDataFormat format, object data)
        {
            CurrentFormat = format;
            CurrentData = data;
        }

        /// <summary>
        /// Retrieves the data that is in this InternalClipboard, if it matches the specified format.
        /// </summary>
        public object GetData(InternalClipboardDataFormat format)
        {
            // A matching format can still return null if null was stored; GetDataPresent cannot
            // tell the two cases apart.
            if (GetDataPresent(format))
            {
                return CurrentData;
            }

            return null;
        }

        /// <summary>
        ///  Returns a value indicating whether the data stored in this InternalClipboard is in the specified format.
        /// </summary>
        public bool GetDataPresent(InternalClipboardDataFormat format)
        {
            return CurrentFormat == format;
        }

        #endregion
    }

}
