using Studio.View.Module.Document.Disturbances;

namespace Studio.View.Module.Courier.Documents.Disturbances
{
    /// <summary>
    /// COMTRADE formats a Courier disturbance record is saved in: the texts ACourierDRFile takes
    /// (1999 is its default, so it is preselected). Compressed and uncompressed records offer the
    /// same formats.
    /// </summary>
    public class CourierDisturbanceFormatProvider : IDisturbanceFormatProvider
    {
        private readonly string[] mSupportedFormats = new string[] { "1991", "1999", "2001" };

        public DisturbanceFormatProviderModeEnum Mode { get; set; }

        public string[] SupportedFormats
        {
            get { return mSupportedFormats; }
        }

        public int DefaultFormatIndex
        {
            get { return 1; }
        }
    }
}
