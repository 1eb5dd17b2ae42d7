using System;
using System.Globalization;
using System.Threading;
using System.IO;
using System.Collections.Generic;
using System.Diagnostics;

// CID lib
using CIDLib.SCL_DATA_MODEL;
using CIDLib.SCL_DATA_MODEL.SCL_Processor3_1;

// other libs
using SCLLib;
using MCLLib;
using CommonsLib.SclMngWrapper;
using IEC61850_IED_Configurator;

// studio libs
using Studio.Iec61850Bridge.Interface;

namespace Studio.Iec61850Bridge
{
    /// <summary>
    /// Class to wrap functionality of SCL library.
    /// </summary>
    public class ASclWrapper : ISclWrapper
    {
        /// <summary>
        /// Static, so every wrapper instance shares one table of open files, keyed by the path
        /// hash.
        /// </summary>
        private static Dictionary<int, ASclFiles> sclFilesMapper = new Dictionary<int, ASclFiles>();

        /// <summary>
        /// Empty constructor of ASclWrapper class.
        /// </summary>
        public ASclWrapper()
        {
        }

        /// <summary>
        /// Ensure compatibility with the way numbers are expected to be shown by the wrapped library, overcoming the bad way the wrapped library
        /// has to show numbers. This method shall be executed before calling any wrapped library method that works with file's content.
        /// </summary>
        private void SetNumberFormat()
        {
            // Starts from the current culture and changes only the separators, so all other
            // culture settings stay as they were.
            System.Globalization.CultureInfo newCulture = new System.Globalization.CultureInfo(System.Threading.Thread.CurrentThread.CurrentCulture.Name);
            newCulture.NumberFormat.NumberDecimalSeparator = ".";
            newCulture.NumberFormat.NumberGroupSeparator = ",";
            newCulture.NumberFormat.PercentDecimalSeparator = ".";
            newCulture.NumberFormat.PercentGroupSeparator = ",";
            newCulture.NumberFormat.CurrencyDecimalSeparator = ".";
            newCulture.NumberFormat.CurrencyGroupSeparator = ",";
            // This changes the culture of the calling thread for good; it is not put back
            // afterwards.
            System.Threading.Thread.CurrentThread.CurrentCulture = newCulture;
        }

        /// <summary>
        /// Validate a SCL file against its schema.
        /// </summary>
        /// <param name="sclApplicationPath">Path of SCL folder.</param>
        /// <param name="sclFilePath">Path to SCL file.</param>
        /// <param name="report">Explanatory message of SCL file validation failure.</param>
        /// <returns>True if SCL file is valid, otherwise false.</returns>
        public bool ValidateSclFile(string sclApplicationPath, string sclFilePath, ref string report)
        {
            SetNumberFormat();

            bool isSclFileValid = false;

            try
            {
                cValidate_schema validateSchema = new cValidate_schema(sclFilePath);
                validateSchema.ApplicationPath = sclApplicationPath;
                validateSchema.Execute();

                isSclFileValid = validateSchema.Is_valid_against_schema;
                if (!isSclFileValid)
                {
                    report = validateSchema.Invalidity_reason;
                }
            }
            catch (Exception ex)
            {
                // Exceptions are reported through the report argument like ordinary validation
                // failures, so the method does not throw.
                report = ex.Message;
                isSclFileValid = false;
            }

            return isSclFileValid;
        }

        /// <summary>
        /// Load a new SCL file. If file is already loaded, it is just locked.
        /// </summary>
        /// <param name="sclFilePath">Path to SCL file.</param>
        /// <param name="sclFileId">Output parameter holding SCL file ID.</param>
        /// <returns>True if SCL file was newly loaded, false if SCL file was already loaded.</returns>
        public bool LoadSclFile(string sclFilePath, ref int sclFileId)
        {
            SetNumberFormat();

            // check whether file exist or not
            if (!File.Exists(sclFilePath))
            {
                throw new Exception(string.Format("Path does not exist: {0}", sclFilePath));
            }

            // The ID is the string hash of the path text, so two spellings of the same file get
            // different IDs. String.GetHashCode is not stable between runs, so IDs must not be
            // stored.
            sclFileId = sclFilePath.GetHashCode();
            // A file that is already open is not loaded again; only its use count goes up, and the
            // return value is false.
            if (sclFilesMapper.ContainsKey(sclFileId))
            {
                // increment file instance counter
                sclFilesMapper[sclFileId].LockInstance();

                return false;
            }

            // try to perform schema migration and generates output in temporary file (if transformation is applicable)
            string transformedFile = string.Empty;
            bool isTransformedFileGenerated = false;
            try
            {
                isTransformedFileGenerated = SclMngTransformer.ToInternal(sclFilePath, ref transformedFile);
            }
            catch (SclMngTransfromerException exc)
            {
                Trace.WriteLine(string.Format("SclMngTransformer.ToInternal() failed. SclMngTransfromerException occured: {0}", exc.ToString()));
                // A failed transformation also returns false, the same result as an already-open
                // file, so callers cannot tell the two apart.
                return false;
            }
            catch (Exception exc)
            {
                Trace.WriteLine(string.Format("SclMngTransformer.ToInternal() failed. Exception occured: {0}", exc.ToString()));
                return false;
            }

            // create ASclFile object to store the SCL file
            ASclFile sclFile = null;
            if (isTransformedFileGenerated)
            {
                // try to load already transformed file
                sclFile = new ASclFile(transformedFile, true);
            }
            else
            {
                sclFile = new ASclFile(sclFilePath);
            }

            // load IEDs from SCL file
            if (!sclFile.LoadIeds())
            {
                // The file is added to the table only after its IEDs load, so a failed load leaves
                // no entry behind.
                throw new Exception(string.Format("Error during Loading IEDs {0}", sclFilePath));
            }

            // map the new file
            sclFilesMapper.Add(sclFileId, new ASclFiles(sclFile));

            return true;
        }

        /// <summary>
        /// Close already opened SCL file.
        /// </summary>
        /// <param name="sclFileId">SCL file Id.</param>
        public void CloseSclFile(int sclFileId)
        {
            // Unknown IDs are ignored, so extra closes do not throw.
            if (sclFilesMapper.ContainsKey(sclFileId))
            {
                // decrement file instance counter
                sclFilesMapper[sclFileId].ReleaseInstance();

                // if file instance counter is zero, remove the file
                if (!sclFilesMapper[sclFileId].IsAnyInstanceUsed)
                {
                    ASclFile sclFile = sclFilesMapper[sclFileId].SclFile;
                    if (sclFile.IsTemporary)
                    {
                        // Deletes the whole folder of the temporary file, recursively, not just
                        // the file itself.
                        Directory.Delete(System.IO.Path.GetDirectoryName(sclFile.Path), true);
                    }

                    sclFilesMapper.Remove(sclFileId);
                }
            }
        }

        /// <summary>
        /// Get SCL file header ID.
        /// </summary>
        /// <param name="sclFileId">Id of SCL file.</param>
        /// <returns>SCL file header ID.</returns>
        public string GetSclFileHeaderId(int sclFileId)
        {
            string headerId = string.Empty;

            if (sclFilesMapper.ContainsKey(sclFileId))
            {
                ASclFile sclFile = sclFilesMapper[sclFileId].SclFile;
                headerId = sclFile.HeaderId;
            }

            return headerId;
        }
        
        /// <summary>
        /// Get SCL file IEC 61850 edition.
        /// </summary>
        /// <param name="sclFileId">SCL file Id.</param>
        /// <returns>SCL file edition.</returns>
        public int GetSclIecEdition(int sclFileId)
        {
            int sclEdition = 0;
            if (sclFilesMapper.ContainsKey(sclFileId))
            {
                ASclFile sclFile = sclFilesMapper[sclFileId].SclFile;
                sclEdition = sclFile.IecEdition;
            }

            return sclEdition;
        }

        /// <summary>
        /// Get number of IEDs.
        /// </summary>
        /// <param name="sclFileId">SCL file Id.</param>
        /// <returns>Number of IEDs.</returns>
        public int GetIedCount(int sclFileId)
        {
            int sclIedCount = 0;

            if (sclFilesMapper.ContainsKey(sclFileId))
            {
                ASclFile sclFile = sclFilesMapper[sclFileId].SclFile;
                sclIedCount = sclFile.GetIedCount();
            }

            return sclIedCount;
        }

        /// <summary>
        /// Get specified IED.
        /// </summary>
        /// <param name="sclFileId">SCL file Id.</param>
        /// <param name="iedId">IED Id.</param>
        /// <returns>SCL IED or null if not found.</returns>
        public ISclIed GetIed(int sclFileId, int iedId)
        {
            ISclIed sclIed = null;

            if (sclFilesMapper.ContainsKey(sclFileId))
            {
                ASclFile sclFile = sclFilesMapper[sclFileId].SclFile;
                sclIed = sclFile.GetIed(iedId);
            }

            return sclIed;
        }

        /// <summary>
        /// Create MCL file for a specific IED.
        /// </summary>
        /// <param name="sclFileId">SCL file ID.</param>
        /// <param name="sclIed">SCL IED.</param>
        /// <param name="mclFilePath">Output path for generated MCL file.</param>
        /// <returns>True if generation was successful, otherwise false.</returns>
        public bool CreateMclFileForIed(int sclFileId, ISclIed sclIed, string mclFilePath)
        {
            SetNumberFormat();

            bool ret = false;
            if (!sclFilesMapper.ContainsKey(sclFileId))
            {
                return false;
            }

            ASclFile sclFile = sclFilesMapper[sclFileId].SclFile;
            ASclIed aSclIed = sclIed as ASclIed;
            // A non-ASclIed argument makes the cast yield null and the next member access throw.
            cIEDIdentification iedIdentification = aSclIed.Ied.Clone() as cIEDIdentification;

            cMCL mcl = new cMCL(sclFile.Path);
            cMCB mcb = new cMCB();

            // generate MCL data from SCL data
            cMCLData generatedMclData = mcl.GenerateMCLFromSCL(iedIdentification);
            cMCLData filteredMclData = new cMCLData();

            // generate filtered MCL data from MCL data
            cMCLFilter filter = new cMCLFilter();
            filter.FilterMCLData(generatedMclData, ref filteredMclData);

            // generate MCB file by encoding the filtered MCL data
            ret = mcb.EncodeMCLToMCB(filteredMclData, iedIdentification, mclFilePath);

            return ret;
        }

        /// <summary>
        /// Create CID file for a specific IED.
        /// </summary>
        /// <param name="sclFileId">SCL file ID.</param>
        /// <param name="sclIed">SCL IED.</param>
        /// <param name="cidFilePath">Output path for generated CID file.</param>
        /// <param name="icdTemplatePath">Path to ICD template.</param>
        /// <returns>True if generation was successful, otherwise false.</returns>
        public bool CreateCidFileForIed(int sclFileId, ISclIed sclIed, string cidFilePath, string icdTemplatePath)
        {
            SetNumberFormat();

            bool ret = false;
            if (!sclFilesMapper.ContainsKey(sclFileId))
            {
                return false;
            }

            string inputSCLData;
            ASclFile sclFile = sclFilesMapper[sclFileId].SclFile;
            inputSCLData = sclFile.Path;

            ASclIed aSclIed = sclIed as ASclIed;
            cIEDIdentification iedIdentification = aSclIed.Ied.Clone() as cIEDIdentification;

            cMCL sclMCL = new cMCL(sclFile.Path);

            // generate MCL data from SCL data
            cMCLData inputMCLData = sclMCL.GenerateMCLFromSCLEd2(iedIdentification);

            // generate filtered MCL data from MCL data
            cMCLData outputMCLData = new cMCLData();
            cMCLFilter filter = new cMCLFilter();
            filter.FilterMCLDataEd2(inputMCLData, ref outputMCLData);

            cSCLExport3_1 sclProc = new cSCLExport3_1();

            // The cast selects the generic encoding method on the base type, with SCL as the
            // output model.
            ret = ((cSclMCL)sclProc).EncodeMCLDataIntoSCL<SCL>(outputMCLData, icdTemplatePath, cidFilePath);
            
            return ret;
        }

        /// <summary>
        /// Find best template for given IED.
        /// </summary>
        /// <param name="sclFileId">SCL file ID.</param>
        /// <param name="sclIed">SCL IED.</param>
        /// <returns>Template path for CID file creation or empty string if not found.</returns>
        public string FindTemplateEd2ByUniqueID(int sclFileId, ISclIed sclIed)
        {
            SetNumberFormat();

            if (!sclFilesMapper.ContainsKey(sclFileId))
            {
                return string.Empty;
            }

            string inputSCLData;
            ASclFile sclFile = sclFilesMapper[sclFileId].SclFile;
            inputSCLData = sclFile.Path;

            ASclIed aSclIed = sclIed as ASclIed;
            cIEDIdentification iedIdentification = aSclIed.Ied.Clone() as cIEDIdentification;

            cMCL sclMCL = new cMCL(sclFile.Path);

            // generate MCL data from SCL data
            cMCLData inputMCLData = sclMCL.GenerateMCLFromSCLEd2(iedIdentification);
            
            // The form is built only to run its template search by the unique ID; it is never
            // shown.
            frmNewMCL frmNew = new frmNewMCL(inputMCLData.IEDDetails.UniqueID);
            
            // A false result from the preprocessing is treated as a found template; true gives an
            // empty string.
            if(!frmNew.PerformPreProcessing()) 
            { 
                return frmNew.Template_filename; 
            }

            return string.Empty;
        }
    }
}
