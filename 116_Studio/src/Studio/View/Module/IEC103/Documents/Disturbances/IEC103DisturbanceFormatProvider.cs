/*
 * Declares the disturbance record formats offered for IEC103: four fixed format names, with index
 * 3 as the default, and a read-write mode.
 */
using Studio.View.Module.Document.Disturbances;

namespace Studio.View.Module.IEC103.Documents.Disturbances
{
    public class IEC103DisturbanceFormatProvider : IDisturbanceFormatProvider
    {
        private string[] mSupportedFormats = new string[] { "1991 (ASCII)", "1991 (binary)","2001 (ASCII)", "2001 (binary)" };
        private int mDefaultFormatIndex = 3; // "2001 (binary)"
        private DisturbanceFormatProviderModeEnum mMode = DisturbanceFormatProviderModeEnum.READ_WRITE;

        public DisturbanceFormatProviderModeEnum Mode
        {
            get { return mMode; }
            // The assigned value is discarded, so Mode keeps returning READ_WRITE.
            set {  }
        }

        public string[] SupportedFormats
        {
            get { return mSupportedFormats; }
        }

        public int DefaultFormatIndex
        {
            get { return mDefaultFormatIndex; }
        }
    }
}
