using System.Runtime.ExceptionServices;
using Studio.Data.Driver.File;
using Studio.Data.Model;

namespace Studio.Data.Driver.Courier
{
    /// <summary>
    /// Courier PSL logic file. The version thresholds below are static and shared by every
    /// instance.
    /// </summary>
    public class ACourierBinaryPslFile : ACourierBinaryFile
    {
        public static IPSLEdFileOpsEx2 mPSLEdFileOpsEx2 = null;
        /// <summary>
        /// Version at or above which a reference is expected in the file.
        /// </summary>
        public static int MinVersionForReference = 512;
        /// <summary>
        /// Version at or above which the logic-only CRC variant applies.
        /// </summary>
        public static int MinVersionForEnhLogicOnlyCRC = 768;
     
        private int mCrcType;

        System.Threading.Thread mProgressThread;

        //---------------Construction-------------------

        /// <summary>
        /// Default constructor
        /// </summary>
        public ACourierBinaryPslFile()
        {
            mProgressThread = null;
        }
        
        #region File operations

        /// <summary>
        /// Reads the PSL settings of the group the subdomain names from the device into the file.
        /// </summary>
        public override int Download()
        {
            Domain = (int)eCourierDomain.PslSetting;
            return ExtractFromDevice();
        }

        /// <summary>
        /// Writes the file to the PSL settings of the group the subdomain names.
        /// </summary>
        public override int Upload()
        {
            Domain = (int)eCourierDomain.PslSetting;
            return SendToDevice();
        }

        /// <summary>
        /// Sends the file to the PSL of the group the subdomain names, with its reference and CRC
        /// type. Returns the bridge's result (0 when done).
        /// </summary>
        public unsafe int UploadExt()
        {
            fixed (char* pFileName = FullFileName)
            fixed (char* pReference = Reference ?? string.Empty)
            fixed (int* pProgress = &m_iProgress)
            fixed (int* pCancel = &m_iCancel) {
                return ACourierFileDll.CFWUploadPSL(pFileName, Subdomain, pReference, CrcType, pProgress, pCancel);
            }
        }

        /// <summary>
        /// Reads the PSL of the group the subdomain names from the device into the file. Returns
        /// the bridge's result (0 when done).
        /// </summary>
        public unsafe int DownloadExt()
        {
            fixed (char* pFileName = FullFileName)
            fixed (char* pReference = Reference ?? string.Empty)
            fixed (int* pProgress = &m_iProgress)
            fixed (int* pCancel = &m_iCancel) {
                return ACourierFileDll.CFWDownloadPSL(Subdomain, pReference, pFileName, pProgress, pCancel);
            }
        }

        [HandleProcessCorruptedStateExceptions]
        protected override void Dispose(bool disposing)
        {
			if (disposing)
			{
				//Managed resources will be released automacticaly :-)
				try
				{
					;
				}
				finally
				{
					base.Dispose(disposing);
				} 
			}
			else
			{
				//Unmanaged resources only :-)
				try
				{
					;
				}
				finally
				{
					base.Dispose(disposing); 
				} 
			}
        }
        #endregion

        #region Properties

        public int CrcType
        {
            get { return mCrcType; }
            set { mCrcType = value; }
        }

        #endregion
    }
}
