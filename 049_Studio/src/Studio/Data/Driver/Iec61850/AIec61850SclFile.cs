/*
 * Opens an SCL file through the native AIec61850Dll.SclWrapper and then queries it by the numeric
 * id the wrapper assigns. LoadSclFile stores that id in sclFileId. The IED, header, edition,
 * template and file-creation methods all pass the id back to the wrapper, so they rely on a
 * successful load first; ValidateSclFile works from the path instead. Disposal, whether explicit
 * or through finalization, closes the id with CloseSclFile. Wrapper exceptions are logged to debug
 * output and become false, empty strings, zero, null or Unknown instead of being thrown.
 */
using System;
using System.IO;
using System.Diagnostics;
using System.Runtime.ExceptionServices;
using Studio.Data.Driver.File;

using Studio.Iec61850Bridge.Interface;

// Manages .icd, .cid and .scd files

namespace Studio.Data.Driver.Iec61850
{
    public class AIec61850SclFile : AFileNamed
    {
        /// <summary>
        /// The alternate names are aliases of Edition1 and Edition2, so for example EdII equals
        /// Edition2 (2).
        /// </summary>
        public enum IecEdition
        {
            Unknown = 0,
            Edition1 = 1,
            Edition2 = 2,
            IEC61850Ed1 = Edition1,
            IEC61850Ed2 = Edition2,
            EdII = Edition2
        }

        #region Members
        /// <summary>
        /// Filled by LoadSclFile through the wrapper's ref parameter and then passed to every
        /// query. It holds 0 until a load assigns it, and CloseSclFile receives whatever value it
        /// holds at disposal.
        /// </summary>
        private Int32 sclFileId;
        #endregion

        #region Construction

        public AIec61850SclFile()
        {
        }
        #endregion

        #region Dispose

        /// <summary>
        /// Both paths close the native id. Explicit disposal reaches ReleaseUnmanaged through
        /// ReleaseManaged; finalization calls it directly. In each path a finally block still runs
        /// the matching base.Dispose even if the release throws.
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
                return;
            }
            try
            {
                ReleaseUnmanaged();
            }
            finally
            {
                base.Dispose(false);
            }
        }

        private void ReleaseManaged()
        {
            ReleaseUnmanaged();
            return;
        }

        /// <summary>
        /// Catches exceptions from CloseSclFile, so a failed close is only logged and never escapes
        /// Dispose or the finalizer.
        /// </summary>
        private void ReleaseUnmanaged()
        {
            try
            {
                AIec61850Dll.SclWrapper.CloseSclFile(sclFileId);
            }
            catch (Exception exc)
            {
                Debug.WriteLine("Studio::Data::Driver::Iec61850::AIec61850SclFile::!AIec61850SclFile(): " + "!AIec61850SclFile() throws an exception");
                Debug.WriteLine("Studio::Data::Driver::Iec61850::AIec61850SclFile::!AIec61850SclFile(): " + exc.Message);
            }
            return;
        }

        #endregion

        #region External Dll
        /// <summary>
        /// Runs validation on the path, not on the loaded id, so it needs no prior LoadSclFile. The
        /// wrapper writes its findings into report through the ref parameter. An exception returns
        /// false.
        /// </summary>
        public Boolean ValidateSclFile(ref String report)
        {
            Boolean retVal;
            String sclFilePath = FileName;
            Debug.Assert(!String.IsNullOrEmpty(FilePath));
            Debug.Assert(!String.IsNullOrEmpty(FileName));
            if (this.FilePath != null)
            {
                sclFilePath = Path.Combine(this.FilePath, this.FileName);
            }

            retVal = false;
            try
            {
                retVal = AIec61850Dll.SclWrapper.ValidateSclFile(AIec61850Dll.BinPath, sclFilePath, ref report);
            }
            catch (Exception exc)
            {
                Debug.WriteLine("Studio::Data::Driver::Iec61850::AIec61850SclFile::ValidateSclFile(): " + "ValidateSclFile() throws an exception");
                Debug.WriteLine("Studio::Data::Driver::Iec61850::AIec61850SclFile::ValidateSclFile(): " + exc.Message);
                retVal = false;
            }

            return retVal;
        }

        /// <summary>
        /// On success, the wrapper stores the new id in sclFileId, and later calls use that id. An
        /// exception returns false, and sclFileId then holds whatever value it had at that point.
        /// </summary>
        public Boolean LoadSclFile()
        {
            Boolean retVal;
            String sclFilePath = FileName;
            Debug.Assert(!String.IsNullOrEmpty(FilePath));
            Debug.Assert(!String.IsNullOrEmpty(FileName));
            if (this.FilePath != null)
            {
                sclFilePath = Path.Combine(this.FilePath, this.FileName);
            }

            retVal = false;
            try
            {
                retVal = AIec61850Dll.SclWrapper.LoadSclFile(sclFilePath, ref sclFileId);
            }
            catch (Exception exc)
            {
                Debug.WriteLine("Studio::Data::Driver::Iec61850::AIec61850SclFile::LoadSclFile(): " + "LoadSclFile() throws an exception");
                Debug.WriteLine("Studio::Data::Driver::Iec61850::AIec61850SclFile::LoadSclFile(): " + exc.Message);
                retVal = false;
            }

            return retVal;
        }

        /// <summary>
        /// Passes the loaded file's id together with the given IED and the target path to the
        /// wrapper. Returns false on an exception.
        /// </summary>
        public Boolean CreateMclFile(ISclIed sclIed, String mclFilePath)
        {
            Boolean retVal = false;
            try
            {
                retVal = AIec61850Dll.SclWrapper.CreateMclFileForIed(sclFileId, sclIed, mclFilePath);
            }
            catch (Exception exc)
            {
                Debug.WriteLine("Studio::Data::Driver::Iec61850::AIec61850SclFile::CreateMclFile(): " + "CreateMclFile() throws an exception");
                Debug.WriteLine("Studio::Data::Driver::Iec61850::AIec61850SclFile::CreateMclFile(): " + exc.Message);
                retVal = false;
            }

            return retVal;
        }

        /// <summary>
        /// Works like CreateMclFile but writes a CID file and also passes icdTemplatePath to the
        /// wrapper.
        /// </summary>
        public Boolean CreateCidFile(ISclIed sclIed, String cidFilePath, String icdTemplatePath)
        {
            Boolean retVal = false;
            try
            {
                retVal = AIec61850Dll.SclWrapper.CreateCidFileForIed(sclFileId, sclIed, cidFilePath, icdTemplatePath);
            }
            catch (Exception exc)
            {
                Debug.WriteLine("Studio::Data::Driver::Iec61850::AIec61850SclFile::CreateCidFile(): " + "CreateCidFile() throws an exception");
                Debug.WriteLine("Studio::Data::Driver::Iec61850::AIec61850SclFile::CreateCidFile(): " + exc.Message);
                retVal = false;
            }

            return retVal;
        }

        /// <summary>
        /// Passes the loaded id and the given IED to the wrapper and returns its string. Returns an
        /// empty string on an exception.
        /// </summary>
        public String FindTemplateEd2ByUniqueID(ISclIed sclIed)
        {
            String uniqueID = null;
            Exception exc = null;
            uniqueID = String.Empty;
            try
            {
                uniqueID = AIec61850Dll.SclWrapper.FindTemplateEd2ByUniqueID(sclFileId, sclIed);
            }
            catch (Exception ex)
            {
                exc = ex;
                Debug.WriteLine("Studio::Data::Driver::Iec61850::AIec61850SclFile::FindTemplateEd2ByUniqueID(): " + "FindTemplateEd2ByUniqueID() throws an exception");
                Debug.WriteLine("Studio::Data::Driver::Iec61850::AIec61850SclFile::FindTemplateEd2ByUniqueID(): " + exc.Message);
                uniqueID = String.Empty;
            }
            return uniqueID;
        }

        public String GetSclFileHeaderId()
        {
            String headerId = null;
            Exception exc = null;
            headerId = String.Empty;
            try
            {
                headerId = AIec61850Dll.SclWrapper.GetSclFileHeaderId(sclFileId);
            }
            catch (Exception ex)
            {
                exc = ex;
                Debug.WriteLine("Studio::Data::Driver::Iec61850::AIec61850SclFile::GetSclFileHeaderId(): " + "GetSclFileHeaderId() throws an exception");
                Debug.WriteLine("Studio::Data::Driver::Iec61850::AIec61850SclFile::GetSclFileHeaderId(): " + exc.Message);
                headerId = String.Empty;
            }
            return headerId;
        }

        /// <summary>
        /// Returns 0 on an exception, the same value as a file with no IEDs.
        /// </summary>
        public int GetIedCount()
        {
            Int32 iedCount = 0;
            try
            {
                iedCount = AIec61850Dll.SclWrapper.GetIedCount(sclFileId);
            }
            catch (Exception exc)
            {
                Debug.WriteLine("Studio::Data::Driver::Iec61850::AIec61850SclFile::GetIedCount(): " + "GetIedCount() throws an exception");
                Debug.WriteLine("Studio::Data::Driver::Iec61850::AIec61850SclFile::GetIedCount(): " + exc.Message);
                iedCount = 0;
            }
            return iedCount;
        }

        /// <summary>
        /// Passes iedId to the wrapper together with the loaded id. Returns null on an exception,
        /// so callers must check the result.
        /// </summary>
        public ISclIed GetIed(Int32 iedId)
        {
            ISclIed iedObj = null;
            try
            {
                iedObj = AIec61850Dll.SclWrapper.GetIed(sclFileId, iedId);
            }
            catch (Exception exc)
            {
                Debug.WriteLine("Studio::Data::Driver::Iec61850::AIec61850SclFile::GetIed(): " + "GetIed() throws an exception");
                Debug.WriteLine("Studio::Data::Driver::Iec61850::AIec61850SclFile::GetIed(): " + exc.Message);
                iedObj = null;
            }
            return iedObj;
        }

        /// <summary>
        /// An exception falls back to 0, which is Unknown.
        /// </summary>
        public IecEdition GetSclIecEdition()
        {
            Int32 edition = 0;
            try
            {
                edition = AIec61850Dll.SclWrapper.GetSclIecEdition(sclFileId);
            }
            catch (Exception exc)
            {
                Debug.WriteLine("Studio::Data::Driver::Iec61850::AIec61850SclFile::GetSclIecEdition(): " + "GetSclIecEdition() throws an exception");
                Debug.WriteLine("Studio::Data::Driver::Iec61850::AIec61850SclFile::GetSclIecEdition(): " + exc.Message);
                edition = 0;
            }
            // The cast does not check range, so a native value other than 0, 1 or 2 produces an
            // IecEdition with no named member.
            return (IecEdition)edition;
        }

        #endregion
    }
}
