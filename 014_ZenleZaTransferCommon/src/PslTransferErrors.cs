using Melrovex.Globalization;

namespace ZenleZa.Transfer.Common
{
    /// <summary>
    /// Errors for PSL file transfers
    /// </summary>
    public static class PSLTransferErrors
    {
        /// <summary>
        /// Returns an error message given the errorcode returned by a PSL file transfer operation
        /// </summary>
        /// <param name="result">Errorcode returned by the PSL file transfer operation</param>
        public static string GetErrorMessage(int result)
        {
            switch (result)
            {
                // Only these connection codes pass the code into the format string; the other
                // named codes use fixed text.
                case -21:
                case -7:
                    return string.Format(LanguageResources.GetString("StudioCouldNotConnectToRelay"), result);
                case -22:
                    return LanguageResources.GetString("StudioCouldNotTransferFile");
                case -23:
                    return LanguageResources.GetString("PslInternalExOccured");
                case -100:
                    return LanguageResources.GetString("PslComExtendedInterfaceIsNotAvailable");
                // Equals 0x80010105 as a signed 32-bit HRESULT.
                case -2147417851:
                    return LanguageResources.GetString("PslEditorProcessNotRunningProperly");
                case -5:
                    return LanguageResources.GetString("InternalError");
                case -2:
                    return LanguageResources.GetString("InvalidParameterError");
                // Any unlisted code, including 0 or a positive value, is reported as an error with
                // its number.
                default:
                    return string.Format(LanguageResources.GetString("PslComExtendedInterfaceReportsError"), result);
            }
        }
    }
}
