namespace Studio.Data.Driver.Courier
{
    /// <summary>
    /// IEC 61850 edition 2 configuration (CID) of a device, kept in the IED configuration banks.
    /// </summary>
    public class ACourierBinaryCidFile : ACourierBinaryMclFile
    {
        /// <summary>
        /// active configuration bank cell value: the same switch cell as for Mcl
        /// </summary>
        public static int CidSwitchActiveBankCell = 6405;

        /// <summary>
        /// Reads the active configuration bank of the device into the file.
        /// </summary>
        public override int Download()
        {
            Domain = (int)eCourierDomain.IEDConfiguration;
            Subdomain = (int)eCourierIEDConfigSubdomain.ConfigurationActive;
            return ExtractFromDevice();
        }

        /// <summary>
        /// Reads the inactive configuration bank of the device into the file.
        /// </summary>
        public override int DownloadInactive()
        {
            Domain = (int)eCourierDomain.IEDConfiguration;
            Subdomain = (int)eCourierIEDConfigSubdomain.ConfigurationInactive;
            return ExtractFromDevice();
        }

        /// <summary>
        /// Writes the file to the inactive configuration bank of the device.
        /// </summary>
        public override int Upload()
        {
            Domain = (int)eCourierDomain.IEDConfiguration;
            Subdomain = (int)eCourierIEDConfigSubdomain.ConfigurationInactive;
            return SendToDevice();
        }
    }
}
