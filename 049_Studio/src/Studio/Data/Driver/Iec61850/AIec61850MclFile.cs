/*
 * Wraps one MCL file on disk, located by FilePath and FileName, and sends its device and template
 * operations to the native AIec61850Dll.MclWrapper. These operations cover sending the file to a
 * device, extracting it from one, switching the device's active bank, creating or converting it
 * from an ICD template, matching template unique ids and exporting it as SCL. Apart from
 * ActionCanceled, every method that calls the wrapper catches any exception, writes it to debug
 * output and returns a failure value (-1, false, an empty string or null) instead of throwing.
 * Upload and Download report progress through ReportProgress into the base class's progress event,
 * and a user cancel reaches the native side through ActionCanceled. The caller sets ProtocolType
 * and ExtractFromActiveBank beforehand; ExportSclFile reads the first and Download reads the
 * second.
 */
using System;
using System.IO;
using System.Diagnostics;
using System.Runtime.ExceptionServices;

using Studio.Globalization;
using Studio.Data.Security;
using Studio.Data.Driver.File;
using Studio.Data.Model;

namespace Studio.Data.Driver.Iec61850
{
    public class AIec61850MclFile : AFileTyped, IProtocolType, IIEC61850OperationResultTranslator
    {
        #region Members
        /// <summary>
        /// Starts at -1 from the constructor and is passed unchanged as the last argument of the
        /// native SCL export in ExportSclFile. This class never interprets the value.
        /// </summary>
        private Int32 mProtocolType;
        /// <summary>
        /// Read only by Download, which hands it to the native extract call. Upload passes the
        /// literal false in the same argument position.
        /// </summary>
        private Boolean mExtractFromActiveBank;
        #endregion

        #region Construction
        public AIec61850MclFile()
        {
            try
            {
                mProtocolType = -1;
            }
            catch
            {
                base.Dispose(true);
                throw;
            }
        }
        #endregion

        #region Methods
        public void ReportProgress(int progress)
        {
            // Progress is always reported against a fixed total of 100, so the native value is
            // treated as a percentage. For example, a callback with 40 raises an event carrying 40
            // of 100. Upload and Download give this method to the wrapper as their progress
            // delegate.
            RaiseProgressChanged(this, new AProgressMonitorEventArgs(progress, 100));
        }

        // Upload - used to connect to the logical device and send the .mcl
        public override Int32 Upload()
        {
            // Sends the file at FilePath/FileName to the device. When FilePath is null, the bare
            // FileName is used as the path. The wrapper's return code is passed through unchanged,
            // and an exception also yields -1.
            Int32 retVal;
            String fileName = this.FileName;
            if (this.FilePath != null)
            {
                fileName = Path.Combine(this.FilePath, this.FileName);
            }

            System.Action<Int32> progressHandler = new System.Action<Int32>(ReportProgress);
            retVal = -1;
            try
            {
                retVal = AIec61850Dll.MclWrapper.SendToDevice(fileName, false, ref progressHandler);
            }
            catch (Exception exc)
            {
                Debug.WriteLine("Studio::Data::Driver::Iec61850::AIec61850MclFile::Upload(): " + "AIec61850MclFile::Upload() throws an exception");
                Debug.WriteLine("Studio::Data::Driver::Iec61850::AIec61850MclFile::Upload(): " + exc.Message);
                retVal = -1;
            }
            return retVal;
        }

        // Download - creates new .mcl file
        public override Int32 Download()
        {
            // Mirrors Upload in the other direction: the same path rule, the same progress
            // delegate, and -1 when the wrapper throws. The target path is where the extracted MCL
            // file is written. ExtractFromActiveBank is read at call time, so it must be set
            // before this runs.
            System.Action<Int32> progressHandler;

            Int32 retVal;
            String fileName = this.FileName;
            if (this.FilePath != null)
            {
                fileName = Path.Combine(this.FilePath, this.FileName);
            }

            progressHandler = new System.Action<Int32>(ReportProgress);
            retVal = -1;
            try
            {
                retVal = AIec61850Dll.MclWrapper.ExtractFromDevice(fileName, ExtractFromActiveBank, ref progressHandler);
            }
            catch (Exception exc)
            {
                Debug.WriteLine("Studio::Data::Driver::Iec61850::AIec61850MclFile::Download(): " + "AIec61850MclFile::Download() throws an exception");
                Debug.WriteLine("Studio::Data::Driver::Iec61850::AIec61850MclFile::Download(): " + exc.Message);
                retVal = -1;
            }
            return retVal;
        }

        // SwitchCell - FCU
        public virtual Int32 SwitchCell()
        {
            // Uses no file path, so it does not depend on FilePath or FileName. Returns the
            // wrapper's code, or -1 when the wrapper throws.
            Int32 retVal = -1;
            try
            {
                retVal = AIec61850Dll.MclWrapper.SwitchActiveBank();
            }
            catch (Exception exc)
            {
                Debug.WriteLine("Studio::Data::Driver::Iec61850::AIec61850MclFile::SwitchCell(): " + "AIec61850MclFile::SwitchCell() throws an exception.");
                Debug.WriteLine("Studio::Data::Driver::Iec61850::AIec61850MclFile::SwitchCell(): " + exc.Message);
                retVal = -1;
            }
            return retVal;
        }

        // Read - returns 0
        public override Int32 Read()
        {
            // None of these overrides touch the file. This class keeps no handle, because each
            // wrapper call receives the path itself. So ReleaseDescriptor has nothing to free and
            // IsOpened stays false.
            return 0;
        }

        // Write - returns -1
        public override Int32 Write()
        {
            return -1;
        }

        // ReleaseDescriptor - empty
        public override void ReleaseDescriptor()
        {
        }

        // IsOpened - returns false
        public override Boolean IsOpened()
        {
            return false;
        }
        #endregion

        #region Properties
        public virtual Int32 ProtocolType
        {
            get
            {
                return mProtocolType;
            }
            set
            {
                mProtocolType = value;
            }
        }
        public virtual Boolean ExtractFromActiveBank
        {
            get
            {
                return mExtractFromActiveBank;
            }
            set
            {
                mExtractFromActiveBank = value;
            }
        }
        #endregion

        #region Implementations
        /// <summary>
        /// Cancels the native operation before the base class runs its own cancel handling. This is
        /// how a cancel reaches an Upload or Download that is still inside the wrapper.
        /// </summary>
        public override void ActionCanceled(object sender, EventArgs e)
        {   // User pressed 'cancel' => Cancel serial operation
            AIec61850Dll.MclWrapper.CancelCurrentOperation();
            base.ActionCanceled(sender, e);
        }
        #endregion

        #region External Dll
        public Boolean IsTemplateVerified(String devType, String modelNumber, String softwareVersion)
        {
            // Returns true only when three things hold: softwareVersion is non-empty, the MCL file
            // yields a non-empty unique id, and a template matching devType, modelNumber,
            // softwareVersion and that id is found. For example, an empty softwareVersion returns
            // false without reading the file. A file whose id comes back empty returns false
            // without searching the templates. Both helpers already turn wrapper exceptions into
            // empty strings.
            Boolean bRes = false;
            try
            {
                if (!String.IsNullOrEmpty(softwareVersion))
                {
                    String uniqueIdMcl = GetUniqueIdFromMclFile();
                    if (!String.IsNullOrEmpty(uniqueIdMcl))
                    {
                        bRes = !String.IsNullOrEmpty(FindTemplateByUniqueId(devType, modelNumber, softwareVersion, uniqueIdMcl));
                    }
                }
            }
            catch (Exception exc)
            {
                Debug.WriteLine("Studio::Data::Driver::Iec61850::AIec61850MclFile::IsTemplateVerified(): " + "AIec61850MclFile::IsTemplateVerified() throws an exception");
                Debug.WriteLine("Studio::Data::Driver::Iec61850::AIec61850MclFile::IsTemplateVerified(): " + exc.Message);
                bRes = false;
            }

            return bRes;
        }

        /// <summary>
        /// Lists the template files under AIec61850Dll.TemplatesPath that the wrapper matches to
        /// devType and modelNumber. On an exception this returns null rather than an array, so
        /// callers must check for null.
        /// </summary>
        public String[] GetIcdFiles(String devType, String modelNumber)
        {
            try
            {
                return AIec61850Dll.MclWrapper.GetIcdFiles(devType, modelNumber, AIec61850Dll.TemplatesPath);
            }
            catch (Exception exc)
            {
                Debug.WriteLine("Studio::Data::Driver::Iec61850::AIec61850MclFile::GetIcdFiles(): " + "AIec61850MclFile::GetIcdFiles(String^, String^) throws an exception");
                Debug.WriteLine("Studio::Data::Driver::Iec61850::AIec61850MclFile::GetIcdFiles(): " + exc.Message);
            }
            return null;
        }

        /// <summary>
        /// Searches the templates folder by device type and model only. Returns the wrapper's
        /// string, or an empty string when the wrapper throws. The exception is kept in a local
        /// only to log its message.
        /// </summary>
        public String FindTemplateByModel(String devType, String modelNumber)
        {
            String uniqueID = null;
            Exception exc = null;
            uniqueID = String.Empty;
            try
            {
                uniqueID = AIec61850Dll.MclWrapper.FindTemplateByModel(devType, modelNumber, AIec61850Dll.TemplatesPath);
            }
            catch (Exception ex)
            {
                exc = ex;
                Debug.WriteLine("Studio::Data::Driver::Iec61850::AIec61850MclFile::FindTemplateByModel(): " + "AIec61850MclFile::FindTemplateByModel(String^, String^, String^) throws an exception");
                Debug.WriteLine("Studio::Data::Driver::Iec61850::AIec61850MclFile::FindTemplateByModel(): " + exc.Message);
                uniqueID = String.Empty;
            }
            return uniqueID;
        }

        /// <summary>
        /// Runs the same search narrowed by softwareVersion, through the wrapper's four-argument
        /// overload. Returns an empty string on an exception.
        /// </summary>
        public String FindTemplateByModel(String devType, String modelNumber, String softwareVersion)
        {
            String icdFile = null;
            Exception exc = null;
            icdFile = String.Empty;
            try
            {
                icdFile = AIec61850Dll.MclWrapper.FindTemplateByModel(devType, modelNumber, softwareVersion, AIec61850Dll.TemplatesPath);
            }
            catch (Exception ex)
            {
                exc = ex;
                Debug.WriteLine("Studio::Data::Driver::Iec61850::AIec61850MclFile::FindTemplateByModel(): " + "AIec61850MclFile::FindTemplateByModel(String^, String^, String^, String^) throws an exception");
                Debug.WriteLine("Studio::Data::Driver::Iec61850::AIec61850MclFile::FindTemplateByModel(): " + exc.Message);
                icdFile = String.Empty;
            }
            return icdFile;
        }

        /// <summary>
        /// Looks up a template by device type, model, software version and a unique id.
        /// IsTemplateVerified passes the id read from this MCL file and counts any non-empty result
        /// as verified. Returns an empty string on an exception.
        /// </summary>
        public String FindTemplateByUniqueId(String devType, String modelNumber, String softwareVersion, String uniqueId)
        {
            String icdFile = null;
            Exception exc = null;
            icdFile = String.Empty;
            try
            {
                icdFile = AIec61850Dll.MclWrapper.FindTemplateByUniqueId(devType, modelNumber, softwareVersion, AIec61850Dll.TemplatesPath, uniqueId);
            }
            catch (Exception ex)
            {
                exc = ex;
                Debug.WriteLine("Studio::Data::Driver::Iec61850::AIec61850MclFile::FindTemplateByUniqueId(): " + "AIec61850MclFile::FindTemplateByUniqueId() throws an exception");
                Debug.WriteLine("Studio::Data::Driver::Iec61850::AIec61850MclFile::FindTemplateByUniqueId(): " + exc.Message);
                icdFile = String.Empty;
            }
            return icdFile;
        }

        /// <summary>
        /// Asks the wrapper whether this MCL file and icdFile match by unique id. The asserts fire
        /// only in debug builds; in release builds a null FilePath falls back to the bare FileName.
        /// An exception returns false, the same value as a mismatch.
        /// </summary>
        public Boolean CheckUniqueIdMatch(String icdFile)
        {
            Boolean retVal;
            String mclFilePath = this.FileName;
            Debug.Assert(!String.IsNullOrEmpty(this.FilePath));
            Debug.Assert(!String.IsNullOrEmpty(this.FileName));
            if (this.FilePath != null)
            {
                mclFilePath = Path.Combine(this.FilePath, this.FileName);
            }

            retVal = false;
            try
            {
                retVal = AIec61850Dll.MclWrapper.CheckUniqueIdMatch(mclFilePath, icdFile);
            }
            catch (Exception exc)
            {
                Debug.WriteLine("Studio::Data::Driver::Iec61850::AIec61850MclFile::CheckUniqueIdMatch(): " + "AIec61850MclFile::CheckUniqueIdMatch() throws an exception");
                Debug.WriteLine("Studio::Data::Driver::Iec61850::AIec61850MclFile::CheckUniqueIdMatch(): " + exc.Message);
                retVal = false;
            }

            return retVal;
        }

        /// <summary>
        /// Asks the wrapper to create the MCL file at FilePath/FileName from the given ICD
        /// template. Returns the wrapper's code, or -1 when it throws.
        /// </summary>
        public Int32 CreateNewMclFile(String icdFile)
        {
            Exception exc = null;
            Debug.Assert(!String.IsNullOrEmpty(this.FilePath));
            Debug.Assert(!String.IsNullOrEmpty(this.FileName));
            String mclFilePath = String.Empty;
            if (this.FilePath != null)
            {
                mclFilePath = Path.Combine(this.FilePath, this.FileName);
            }

            Int32 retVal = -1;
            try
            {
                retVal = AIec61850Dll.MclWrapper.CreateMclFile(mclFilePath, icdFile);
            }
            catch (Exception ex)
            {
                exc = ex;
                Debug.WriteLine("Studio::Data::Driver::Iec61850::AIec61850MclFile::CreateNewMclFile(): " + "AIec61850MclFile::CreateNewMclFile() throws an exception");
                Debug.WriteLine("Studio::Data::Driver::Iec61850::AIec61850MclFile::CreateNewMclFile(): " + exc.Message);
                retVal = -1;
            }

            return retVal;
        }

        /// <summary>
        /// The source of the conversion is always this object's own file; newMclFile and icdFile
        /// are passed alongside it. The wrapper fills report through the ref parameter. Report is
        /// not reset here, so after an exception it keeps whatever value it held at that point, and
        /// -1 is returned.
        /// </summary>
        public Int32 ConvertMclFile(String icdFile, String newMclFile, ref String report)
        {
            Int32 ret;
            String mclFilePath = this.FileName;
            Debug.Assert(!String.IsNullOrEmpty(this.FilePath));
            Debug.Assert(!String.IsNullOrEmpty(this.FileName));
            if (this.FilePath != null)
            {
                mclFilePath = Path.Combine(this.FilePath, this.FileName);
            }

            ret = -1;
            try
            {
                ret = AIec61850Dll.MclWrapper.ConvertMclFile(mclFilePath, newMclFile, icdFile, ref report);
            }
            catch (Exception exc)
            {
                Debug.WriteLine("Studio::Data::Driver::Iec61850::AIec61850MclFile::ConvertMclFile(): " + "AIec61850MclFile::ConvertMclFile() throws an exception");
                Debug.WriteLine("Studio::Data::Driver::Iec61850::AIec61850MclFile::ConvertMclFile(): " + exc.Message);
                ret = -1;
            }

            return ret;
        }

        /// <summary>
        /// Status values returned by ExportSclFile. Every member after
        /// SclPreparationTransformationFailed except FILE_NOT_FOUND is an alias that shares one of
        /// the first seven values. For example, ICD_NOT_FOUND equals CannotFindIcdTemplate (3) and
        /// compares equal to it, and ToString on such a value may print either name. FILE_NOT_FOUND
        /// (7) has its own value, and ExportSclFile never returns it.
        /// </summary>
        public enum ExportSclFileStatusCodeEnum
        {
            Ok = 0,
            OtherError = 1,
            CannotReadFile = 2,
            CannotFindIcdTemplate = 3,
            SclTransformationNotSupported = 4,
            SclTransformationFailed = 5,
            SclPreparationTransformationFailed = 6,
            // Names the export workers use.
            NO_ERROR = Ok,
            UNABLE_TO_READ_FILE = CannotReadFile,
            ICD_NOT_FOUND = CannotFindIcdTemplate,
            TransformationFailed = SclTransformationFailed,
            XslFailed = SclTransformationNotSupported,
            ICD_PATH_NOT_FOUND = SclPreparationTransformationFailed,
            FILE_NOT_FOUND = 7,
        }

        /// <summary>
        /// Exports this MCL file as an SCL file at sclfile in three steps. First it reads the
        /// unique id from the MCL file, then it finds a template by that id alone, then it runs the
        /// native export with BinPath and ProtocolType. Each failing step ends the method with its
        /// own status, so later steps never run.
        /// </summary>
        public ExportSclFileStatusCodeEnum ExportSclFile(String sclfile)
        {
            Int32 retVal;
            Exception exc;
            String mclFilePath = this.FileName;
            Debug.Assert(!String.IsNullOrEmpty(this.FilePath));
            Debug.Assert(!String.IsNullOrEmpty(this.FileName));
            if (this.FilePath != null)
            {
                mclFilePath = Path.Combine(this.FilePath, this.FileName);
            }

            try
            {
                // Get uniqueId from mclFilePath
                String uniqueIdStr = AIec61850Dll.MclWrapper.GetUniqueIdFromMclFile(mclFilePath);
                // A null or empty id is reported as CannotReadFile. An exception from the same
                // call goes to the catch and yields OtherError instead.
                if (String.IsNullOrEmpty(uniqueIdStr))
                {
                    return ExportSclFileStatusCodeEnum.CannotReadFile;
                }
                else
                {
                    // Find ICD file selected in Studio
                    String icdFile1 = AIec61850Dll.MclWrapper.FindTemplateOnlyByUniqueId(AIec61850Dll.TemplatesPath, uniqueIdStr);
                    // Unlike FindTemplateByUniqueId, this lookup ignores device type, model and
                    // software version and matches on the id alone within TemplatesPath.
                    if (String.IsNullOrEmpty(icdFile1))
                    {
                        return ExportSclFileStatusCodeEnum.CannotFindIcdTemplate;
                    }
                    else
                    {
                        retVal = AIec61850Dll.MclWrapper.ExportSclFile(AIec61850Dll.BinPath, mclFilePath, icdFile1, sclfile, mProtocolType);
                        // The codes -1 to -4 map to distinct statuses; for example, -3 becomes
                        // SclTransformationFailed (5). Any other value, including 0 or a positive
                        // number, leaves this chain and ends as Ok.
                        if (retVal == -1)
                        {
                            return ExportSclFileStatusCodeEnum.OtherError;
                        }
                        else if (retVal == -2)
                        {
                            return ExportSclFileStatusCodeEnum.SclPreparationTransformationFailed;
                        }
                        else if (retVal == -3)
                        {
                            return ExportSclFileStatusCodeEnum.SclTransformationFailed;
                        }
                        else if (retVal == -4)
                        {
                            return ExportSclFileStatusCodeEnum.SclTransformationNotSupported;
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                exc = ex;
                Debug.WriteLine("Studio::Data::Driver::Iec61850::AIec61850MclFile::ExportSclFile(): " + "AIec61850MclFile::ExportSclFile() throws an exception");
                Debug.WriteLine("Studio::Data::Driver::Iec61850::AIec61850MclFile::ExportSclFile(): " + exc.Message);
                return ExportSclFileStatusCodeEnum.OtherError;
            }
            return ExportSclFileStatusCodeEnum.Ok;
        }

        /// <summary>
        /// Maps a native result code to IEC61850OperationResult. Codes 0 to 5 select specific
        /// template outcomes, 7 gives Failure and 8 gives Canceled. Code 6 breaks out of the switch
        /// and, like any unlisted code such as -1, also ends as Failure. The method is virtual, so
        /// a subclass can map codes differently.
        /// </summary>
        public virtual IEC61850OperationResult TranslateResultCode(Int32 code)
        {
            switch (code)
            {
                case 0:
                    return IEC61850OperationResult.Ok;
                case 1:
                    return IEC61850OperationResult.FailureTemplateFileNotAvailable;
                case 2:
                    return IEC61850OperationResult.FailureTemplateFileNotValid;
                case 3:
                    return IEC61850OperationResult.FailureTemplateFileWrongOrUnknown;
                case 4:
                    return IEC61850OperationResult.FailureTemplateFileCurrentVersionNotSupported;
                case 5:
                    return IEC61850OperationResult.FailureTemplateFileTooOld;
                case 6:
                    break;
                case 7:
                    return IEC61850OperationResult.Failure;
                case 8:
                    return IEC61850OperationResult.Canceled;
            }
            return IEC61850OperationResult.Failure;
        }

        /// <summary>
        /// Builds the path the same way as the public methods. Returns the id the wrapper reads
        /// from that file, or an empty string on an exception, which IsTemplateVerified treats as
        /// having no id.
        /// </summary>
        private String GetUniqueIdFromMclFile()
        {
            String uniqueID = null;
            Exception exc = null;
            String mclFilePath = this.FileName;
            Debug.Assert(!String.IsNullOrEmpty(this.FilePath));
            Debug.Assert(!String.IsNullOrEmpty(this.FileName));
            if (this.FilePath != null)
            {
                mclFilePath = Path.Combine(this.FilePath, this.FileName);
            }

            uniqueID = String.Empty;
            try
            {
                uniqueID = AIec61850Dll.MclWrapper.GetUniqueIdFromMclFile(mclFilePath);
            }
            catch (Exception ex)
            {
                exc = ex;
                Debug.WriteLine("Studio::Data::Driver::Iec61850::AIec61850MclFile::GetUniqueIdFromMclFile(): " + "AIec61850MclFile::GetUniqueIdFromMclFile() throws an exception");
                Debug.WriteLine("Studio::Data::Driver::Iec61850::AIec61850MclFile::GetUniqueIdFromMclFile(): " + exc.Message);
                uniqueID = String.Empty;
            }
            return uniqueID;
        }

        /// <summary>
        /// Takes a template path rather than this object's file and returns the unique id the
        /// wrapper reads from it. Returns an empty string on an exception.
        /// </summary>
        private String GetUniqueIdFromIcdFile(String icdFile)
        {
            String uniqueID = null;
            Exception exc = null;
            uniqueID = String.Empty;
            try
            {
                uniqueID = AIec61850Dll.MclWrapper.GetUniqueIdFromIcdFile(icdFile);
            }
            catch (Exception ex)
            {
                exc = ex;
                Debug.WriteLine("Studio::Data::Driver::Iec61850::AIec61850MclFile::GetUniqueIdFromIcdFile(): " + "AIec61850MclFile::GetUniqueIdFromIcdFile() throws an exception");
                Debug.WriteLine("Studio::Data::Driver::Iec61850::AIec61850MclFile::GetUniqueIdFromIcdFile(): " + exc.Message);
                uniqueID = String.Empty;
            }
            return uniqueID;
        }
        #endregion

        #region Dispose
        /// <summary>
        /// On explicit disposal, the finally block calls base.Dispose(true) even if ReleaseManaged
        /// throws. Finalization goes straight to base.Dispose(false), since this class holds
        /// nothing of its own to free.
        /// </summary>
        [HandleProcessCorruptedStateExceptions]
        protected override void Dispose(Boolean disposing)
        {
            if (disposing)
            {
                try
                {
                    ReleaseManaged();
                }
                finally
                {
                    base.Dispose(true);
                }
            }
            else
            {
                base.Dispose(false);
            }
        }

        private void ReleaseManaged()
        {
            return;
        }
        #endregion

    }
}
