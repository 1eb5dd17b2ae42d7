using System;
using System.IO;
using System.Diagnostics;

using Studio.Data.Driver.File;
using Studio.Data.Model;

namespace Studio.Data.Driver.Iec61850
{
    /// <summary>
    /// Driver for one .cid device configuration file. Every call goes through
    /// AIec61850Dll.CidWrapper, and failures are reported as return values (-1, false, empty string
    /// or null) rather than exceptions. The device takes the configuration in its binary form, so
    /// Upload converts the CID first and Download converts what the device sends back.
    /// </summary>
    public class AIec61850CidFile : AFileTyped
    {
        #region Members
        private Boolean mExtractFromActiveBank;
        #endregion

        #region Methods
        public void ReportProgress(int progress)
        {
            RaiseProgressChanged(this, new AProgressMonitorEventArgs(progress, 100));
        }

        private String CidFilePath
        {
            get
            {
                return this.FilePath != null ? Path.Combine(this.FilePath, this.FileName) : this.FileName;
            }
        }

        // Upload - converts the .cid to the device's binary form and sends it
        public override Int32 Upload()
        {
            String binaryFile = Path.ChangeExtension(CidFilePath, ".bin");
            System.Action<Int32> progressHandler = new System.Action<Int32>(ReportProgress);
            Int32 retVal = -1;
            try
            {
                if (AIec61850Dll.CidWrapper.ConvertCIDToBinary(CidFilePath, binaryFile))
                {
                    retVal = AIec61850Dll.CidWrapper.SendToDevice(binaryFile, false, ref progressHandler);
                }
            }
            catch (Exception exc)
            {
                Debug.WriteLine("Studio::Data::Driver::Iec61850::AIec61850CidFile::Upload(): " + exc.Message);
                retVal = -1;
            }
            finally
            {
                if (System.IO.File.Exists(binaryFile))
                {
                    System.IO.File.Delete(binaryFile);
                }
            }
            return retVal;
        }

        // Download - extracts the binary configuration and converts it to the .cid
        public override Int32 Download()
        {
            String binaryFile = Path.ChangeExtension(CidFilePath, ".bin");
            System.Action<Int32> progressHandler = new System.Action<Int32>(ReportProgress);
            Int32 retVal = -1;
            try
            {
                retVal = AIec61850Dll.CidWrapper.ExtractFromDevice(binaryFile, ExtractFromActiveBank, ref progressHandler);
                if (retVal == 0 && !AIec61850Dll.CidWrapper.ConvertBinaryToCID(binaryFile, CidFilePath))
                {
                    retVal = -1;
                }
            }
            catch (Exception exc)
            {
                Debug.WriteLine("Studio::Data::Driver::Iec61850::AIec61850CidFile::Download(): " + exc.Message);
                retVal = -1;
            }
            finally
            {
                if (System.IO.File.Exists(binaryFile))
                {
                    System.IO.File.Delete(binaryFile);
                }
            }
            return retVal;
        }

        public override Int32 Read()
        {
            return 0;
        }

        public override Int32 Write()
        {
            return -1;
        }

        public override void ReleaseDescriptor()
        {
        }

        public override Boolean IsOpened()
        {
            return false;
        }

        public override void ActionCanceled(object sender, EventArgs e)
        {
            AIec61850Dll.CidWrapper.CancelCurrentOperation();
            base.ActionCanceled(sender, e);
        }
        #endregion

        #region Properties
        public virtual Boolean ExtractFromActiveBank
        {
            get { return mExtractFromActiveBank; }
            set { mExtractFromActiveBank = value; }
        }
        #endregion

        #region External Dll
        public Boolean IsVerified(String devType, String modelNumber, String softwareVersion)
        {
            try
            {
                return AIec61850Dll.CidWrapper.IsVerified(devType, modelNumber, softwareVersion, CidFilePath);
            }
            catch (Exception exc)
            {
                Debug.WriteLine("Studio::Data::Driver::Iec61850::AIec61850CidFile::IsVerified(): " + exc.Message);
            }
            return false;
        }

        public String[] GetIcdFiles(String devType, String modelNumber)
        {
            try
            {
                return AIec61850Dll.CidWrapper.GetIcdFiles(devType, modelNumber, AIec61850Dll.TemplatesPath);
            }
            catch (Exception exc)
            {
                Debug.WriteLine("Studio::Data::Driver::Iec61850::AIec61850CidFile::GetIcdFiles(): " + exc.Message);
            }
            return null;
        }

        public String FindTemplateByModel(String devType, String modelNumber)
        {
            try
            {
                return AIec61850Dll.CidWrapper.FindTemplateByModel(devType, modelNumber, AIec61850Dll.TemplatesPath);
            }
            catch (Exception exc)
            {
                Debug.WriteLine("Studio::Data::Driver::Iec61850::AIec61850CidFile::FindTemplateByModel(): " + exc.Message);
            }
            return String.Empty;
        }

        public String FindTemplateByModel(String devType, String modelNumber, String softwareVersion)
        {
            try
            {
                return AIec61850Dll.CidWrapper.FindTemplateByModel(devType, modelNumber, softwareVersion, AIec61850Dll.TemplatesPath);
            }
            catch (Exception exc)
            {
                Debug.WriteLine("Studio::Data::Driver::Iec61850::AIec61850CidFile::FindTemplateByModel(): " + exc.Message);
            }
            return String.Empty;
        }

        /// <summary>
        /// Creates the .cid from an ICD template; the IED takes the device type as its name.
        /// </summary>
        public Int32 CreateNewCidFile(String icdFile, String iedName)
        {
            try
            {
                return AIec61850Dll.CidWrapper.CreateCidFile(CidFilePath, icdFile, iedName);
            }
            catch (Exception exc)
            {
                Debug.WriteLine("Studio::Data::Driver::Iec61850::AIec61850CidFile::CreateNewCidFile(): " + exc.Message);
            }
            return -1;
        }

        /// <summary>
        /// Protocol type of the device the file belongs to; the export workers set it.
        /// </summary>
        public Int32 ProtocolType { get; set; }

        public enum ExportSclFileStatusCodeEnum
        {
            NO_ERROR = 0,
            FILE_NOT_FOUND,
            ICD_PATH_NOT_FOUND,
            TransformationFailed,
            XslFailed,
        }

        /// <summary>
        /// Exports the configuration as an Edition 2 SCL file through the bridge's CID export.
        /// </summary>
        public ExportSclFileStatusCodeEnum ExportSclFile(String sclfile)
        {
            if (!System.IO.File.Exists(CidFilePath))
            {
                return ExportSclFileStatusCodeEnum.FILE_NOT_FOUND;
            }
            Int32 retVal;
            try
            {
                retVal = AIec61850Dll.CidWrapper.ExportSclFile(CidFilePath, sclfile, ProtocolType);
            }
            catch (Exception exc)
            {
                Debug.WriteLine("Studio::Data::Driver::Iec61850::AIec61850CidFile::ExportSclFile(): " + exc.Message);
                return ExportSclFileStatusCodeEnum.TransformationFailed;
            }
            switch (retVal)
            {
                case 0:
                    return ExportSclFileStatusCodeEnum.NO_ERROR;
                case -2:
                    return ExportSclFileStatusCodeEnum.ICD_PATH_NOT_FOUND;
                case -4:
                    return ExportSclFileStatusCodeEnum.XslFailed;
                default:
                    return ExportSclFileStatusCodeEnum.TransformationFailed;
            }
        }
        #endregion
    }
}
