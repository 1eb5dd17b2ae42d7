/*
 * Handles MCL configuration files for a device: transfer to and from it over a cCS103 session,
 * lookup of ICD templates by unique ID, creation and conversion of MCL files, and SCL export
 * through an external SCL_Exporter.exe. The public transfer methods require connection parameters,
 * hold the caller's progress callback for the length of the private transfer and clear it
 * afterwards. Each device request is followed by a wait on the inherited mSemaphore, which the
 * response handlers here release after storing mVdewResult or mVdewDetailsResult. The template
 * lookups share a cache that maps a unique ID to ICD paths, and InitializeTemplates rebuilds it
 * only when the templates path changes.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Diagnostics;
using System.Text.RegularExpressions;

using SCLLib;
using MCLLib;
using CommunicationsLib;
using CommonsLib;
using Studio.Iec61850Bridge.Interface;

using Studio.Iec61850Bridge.Utils;
using CommonsLib.SclMngWrapper;


namespace Studio.Iec61850Bridge
{
    /// <summary>
    /// Implements IMclWrapper over Commons, which supplies the connection fields, login handlers,
    /// semaphore, TIMEOUT and shared template helpers used here.
    /// </summary>
    public class AMclWrapper : Commons, IMclWrapper
    {
        /// <summary>
        /// Non-null only during a public transfer call; Vdew_operation_progress forwards progress
        /// to it only then.
        /// </summary>
        Action<int> mReportProgressCallback = null;

        /// <summary>
        /// Returns -1 when no connection parameters are set, before any callback is stored, because
        /// every request in the private transfer reads mConnectionParameters.DeviceAddress.
        /// </summary>
        public int SendToDevice(String fileName, Boolean switchActiveBank, ref Action<int> reportProgress)
        {
            int retVal = CommonsLib.HelperClasses.cConstants.FAILURE;

            if(mConnectionParameters == null)
            {
                // Make sure user gives us connection parameters before.
                return -1;
            }

            mReportProgressCallback = reportProgress;
            retVal = SentToDevice(fileName, switchActiveBank);
            mReportProgressCallback = null;
            
            return retVal;
        }


        /// <summary>
        /// Same guard and callback handling as SendToDevice, around the private extract.
        /// </summary>
        public int ExtractFromDevice(String fileName, Boolean fromActiveBank, ref Action<int> reportProgress)
        {
            int retVal = CommonsLib.HelperClasses.cConstants.FAILURE;

            if(mConnectionParameters == null)
            {
                // Make sure user gives us connection parameters before.
                return -1;
            }

            mReportProgressCallback = reportProgress;
            retVal = ExctractFromDevice(fileName, fromActiveBank);
            mReportProgressCallback = null;

            return retVal;
        }

        /// <summary>
        /// Forwards to the Commons overload with the stored connection parameters, tunnel handle
        /// and login handlers.
        /// </summary>
        public int SwitchActiveBank()
        {
            return SwitchActiveBank(mConnectionParameters, mTunnelHandle, loginUserHandler, loginAcceptedHandler);
        }
        /// <summary>
        /// Path of the last template scan; InitializeTemplates compares against it to skip
        /// rescanning, so files added under the same path after a scan are not seen.
        /// </summary>
        private String lastScannedTemplatesPath = String.Empty;

        /// <summary>
        /// Maps each unique ID read from an ICD file to every file path that carries it, in scan
        /// order; the lookups only ever return the first entry.
        /// </summary>
        Dictionary<String, List<String>> icdFilesDictionary;

        /// <summary>
        /// Downloads fileName to the device in one session: version query, then the configuration
        /// download, then, when asked, SwitchBanks on the same cs. Each request waits on mSemaphore
        /// with TIMEOUT.
        /// </summary>
        private int SentToDevice(String fileName, Boolean makeConfigurationActive)
        {
            int msgLibResult = CommonsLib.HelperClasses.cConstants.FAILURE;

            if (String.IsNullOrEmpty(fileName) == true)
            {
                return msgLibResult;
            }

            VdewOperationTypeEnum opType = VdewOperationTypeEnum.UploadCfg;
            cCS103 cs = GetCS103(mConnectionParameters, mTunnelHandle);

            try
            {
                cCS103.dTransfer_delegate updCallbackDel = new cCS103.dTransfer_delegate(Vdew_operation_response);
                cCS103.dProgress_delegate updprogressCallbackDel = new cCS103.dProgress_delegate(Vdew_operation_progress);
                cCS103.dVersion_delegate prepareBankCallbackDel = new cCS103.dVersion_delegate(Vdew_mclVersion_response);

                if(loginUserHandler != null)
                {
                    cs.SetLoginRequiredHandler(loginUserHandler.Invoke);
                }

                if(loginAcceptedHandler != null)
                {
                    cs.SetLoginAcceptedHandler(loginAcceptedHandler.Invoke);
                }

                cs.GetMCLVersion(mConnectionParameters.DeviceAddress, ref prepareBankCallbackDel);
                if(mSemaphore.WaitOne(TIMEOUT, false) == false)
                {
                    mVdewResult = cCS103.eResult.Failure_general;
                }
                
                cs.DownloadConfiguration(mConnectionParameters.DeviceAddress, fileName, ref updCallbackDel, ref updprogressCallbackDel);

                if (mSemaphore.WaitOne(TIMEOUT, false) == true)
                {
                    // Activation runs only when the download response arrived within TIMEOUT and
                    // mVdewResult holds Success.
                    if (makeConfigurationActive == true && mVdewResult == cCS103.eResult.Success)
                    {
                        cCS103.dSwitch_delegate callbackDel = new cCS103.dSwitch_delegate(Vdew_operation_response);
                        // opType switches to ActivateCfg, so GetVdewOperationResult maps the final
                        // result as an activation rather than an upload.
                        opType = VdewOperationTypeEnum.ActivateCfg;

                        cs.SwitchBanks(mConnectionParameters.DeviceAddress, ref callbackDel);
                        if (mSemaphore.WaitOne(TIMEOUT, false) == false)
                        {
                            mVdewResult = cCS103.eResult.Failure_general;
                        }
                    }
                }
                else
                {
                    mVdewResult = cCS103.eResult.Failure_general;
                }
            }
            finally
            {
                // The session is disposed before the stored results are mapped to the return code.
                if(cs != null)
                {
                    cs.Dispose();
                    msgLibResult = (int)GetVdewOperationResult(mVdewResult, mVdewDetailsResult, opType);
                }
            }

            return msgLibResult;
        }

        /// <summary>
        /// Reads the active or inactive bank into mclFilePath: version query, then bank details,
        /// then the upload, each waiting on mSemaphore. The upload starts only when the details
        /// arrive in time with Success.
        /// </summary>
        private int ExctractFromDevice(String mclFilePath, Boolean fromActiveBank)
        {
            int msgLibResult = CommonsLib.HelperClasses.cConstants.FAILURE;

            if (String.IsNullOrEmpty(mclFilePath) == true)
            {
                return msgLibResult;
            }

            VdewOperationTypeEnum opType = VdewOperationTypeEnum.DownloadCfg;
            // Both results start as failures, so a value left by an earlier call cannot pass for
            // this call's outcome.
            mVdewDetailsResult = cCS103.eResult.Failure_general;
            mVdewResult = cCS103.eResult.Failure_general;
            cCS103 cs = GetCS103(mConnectionParameters, mTunnelHandle);

            try
            {
                cCS103.dTransfer_delegate updCallbackDel = new cCS103.dTransfer_delegate(Vdew_operation_response);
                cCS103.dProgress_delegate updprogressCallbackDel = new cCS103.dProgress_delegate(Vdew_operation_progress);
                cCS103.dBankDetails_delegate createBankCallbackDel = new cCS103.dBankDetails_delegate(Vdew_details_response);
                cCS103.dVersion_delegate prepareBankCallbackDel = new cCS103.dVersion_delegate(Vdew_mclVersion_response);

                if (loginUserHandler != null)
                {
                    cs.SetLoginRequiredHandler(loginUserHandler.Invoke);
                }

                if (loginAcceptedHandler != null)
                {
                    cs.SetLoginAcceptedHandler(loginAcceptedHandler.Invoke);
                }

                cs.GetMCLVersion(mConnectionParameters.DeviceAddress, ref prepareBankCallbackDel);
                // On timeout the version result is forced to failure, since its handler did not
                // report in time.
                if(mSemaphore.WaitOne(TIMEOUT, false) == false)
                {
                    mVdewResult = cCS103.eResult.Failure_general;
                }

                if (fromActiveBank == true)
                {
                    cs.GetActiveBankDetails(mConnectionParameters.DeviceAddress, ref createBankCallbackDel);
                    if (mSemaphore.WaitOne(TIMEOUT, false) == true && mVdewDetailsResult == cCS103.eResult.Success)
                    {
                        cs.UploadActiveBank(mConnectionParameters.DeviceAddress, mclFilePath, ref updCallbackDel, ref updprogressCallbackDel);

                        if (mSemaphore.WaitOne(TIMEOUT, false) == false)
                        {
                            mVdewResult = cCS103.eResult.Failure_general;
                        }
                    }
                }
                else
                {
                    cs.GetInactiveBankDetails(mConnectionParameters.DeviceAddress, ref createBankCallbackDel);
                    if (mSemaphore.WaitOne(TIMEOUT, false) == true && mVdewDetailsResult == cCS103.eResult.Success)
                    {
                        cs.UploadInactiveBank(mConnectionParameters.DeviceAddress, mclFilePath, ref updCallbackDel, ref updprogressCallbackDel);

                        if (mSemaphore.WaitOne(TIMEOUT, false) == false)
                        {
                            mVdewResult = cCS103.eResult.Failure_general;
                        }
                    }

                }

                // A transfer reported as successful still ends as Failure_Cant_save_mcl when no
                // file exists at mclFilePath afterwards.
                if (mVdewDetailsResult == cCS103.eResult.Success && mVdewResult == cCS103.eResult.Success)
                {
                    if (System.IO.File.Exists(mclFilePath) == false)
                    {
                        mVdewResult = cCS103.eResult.Failure_Cant_save_mcl;
                    }
                }
            }
            finally
            {
                // Disposal comes first, then both results are mapped with the DownloadCfg
                // operation type.
                if (cs != null)
                {
                    cs.Dispose();
                    msgLibResult = (int)GetVdewOperationResult(mVdewResult, mVdewDetailsResult, opType);
                }
            }

            return msgLibResult;
        }

        /// <summary>
        /// Passed to cCS103 as the progress delegate; it forwards values only while a public
        /// transfer has set the callback.
        /// </summary>
        private void Vdew_operation_progress(int progress)
        {
            if (mReportProgressCallback != null)
            {
                mReportProgressCallback(progress);
            }
        }

        /// <summary>
        /// Stores the bank-details result and releases the waiting step; exceptions are swallowed
        /// so none reaches the cCS103 code that invoked the delegate.
        /// </summary>
        private void Vdew_details_response(cCS103.eResult result, ref string bankID, ref string bankVersion)
        {
            try
            {
                mVdewDetailsResult = result;

                if (mSemaphore != null)
                {
                    mSemaphore.Release();
                }
            }
            catch (Exception) { }
        }

        /// <summary>
        /// Stores the version result that later steps check, then releases mSemaphore.
        /// </summary>
        private void Vdew_mclVersion_response(cCS103.eResult result, string version)
        {
            try
            {
                mVdewResult = result;
                if (mSemaphore != null)
                {
                    mSemaphore.Release();
                }
            }
            catch (Exception) { }
        }

        /// <summary>
        /// Forwards to the Commons lookup, passing the software version along with type and model.
        /// </summary>
        public String FindTemplateByModel(String devType, String devModelNumber, String devSoftwareVersion, String templatesPath)
        {
            String retVal = String.Empty;

            retVal = FindTemplatePathByModel(devType, devModelNumber, devSoftwareVersion, templatesPath);

            return retVal;
        }

        /// <summary>
        /// Forwards to the Commons EnumerateIcdFiles for the given type and model.
        /// </summary>
        public String[] GetIcdFiles(String devType, String devModelNumber, String templatesPath)
        {
            String[] retVal = null;

            retVal = EnumerateIcdFiles(devType, devModelNumber, templatesPath);

            return retVal;
        }

        /// <summary>
        /// Overload without a software version; it forwards to the matching Commons overload.
        /// </summary>
        public String FindTemplateByModel(String devType, String devModelNumber, String templatesPath)
        {
            String retVal = String.Empty;

            retVal = FindTemplatePathByModel(devType, devModelNumber, templatesPath);

            return retVal;
        }

        /// <summary>
        /// Scans each top-level subdirectory of templatesPath that matches IcdDirSearchPattern for
        /// files matching IcdFileSearchPattern, loads each one as cSCL and groups the paths by
        /// unique ID. Files without an ID are left out, and a missing directory leaves an empty
        /// dictionary. Example: a.icd and b.icd both carrying ID X give X → [a.icd, b.icd], and the
        /// lookups return only a.icd for X.
        /// </summary>
        private void InitializeTemplates(String templatesPath)
        {
            // String.Equals is ordinal, so the same folder written with different casing or with a
            // trailing separator triggers a full rescan.
            if (lastScannedTemplatesPath.Equals(templatesPath) == true)
            {
                return;
            }

            lastScannedTemplatesPath = templatesPath;
            // A fresh dictionary replaces the old one, so entries from a previous path do not mix
            // into the new scan.
            icdFilesDictionary = new Dictionary<string, List<string>>();

            if (Directory.Exists(templatesPath))
            {
                string[] iedPath = Directory.GetDirectories(templatesPath, Commons.IcdDirSearchPattern, SearchOption.TopDirectoryOnly);
                foreach (string path in iedPath)
                {
                    string[] templateFiles = Directory.GetFiles(path, Commons.IcdFileSearchPattern, SearchOption.TopDirectoryOnly);

                    foreach (string templateFile in templateFiles)
                    {
                        SCLLib.cSCL icd = new cSCL(templateFile);

                        String uniqueId = icd.GetUniqueID(Commons.SclUniqueIdTag);
                        if (String.IsNullOrEmpty(uniqueId) == false)
                        {
                            if (icdFilesDictionary.ContainsKey(uniqueId))
                            {
                                icdFilesDictionary[uniqueId].Add(templateFile);
                            }
                            else
                            {
                                icdFilesDictionary.Add(uniqueId, new List<String>() { templateFile });
                            }
                        }
                    }
                }
            }

            // IDs carried by more than one file are only traced; all duplicate paths stay in the
            // dictionary.
            foreach (KeyValuePair<String, List<String>> uniqueIdEntry in icdFilesDictionary)
            {
                if (uniqueIdEntry.Value.Count > 1)
                {
                    Trace.WriteLine("Shared FennoZa-UniqueID: " + uniqueIdEntry.Key);
                    foreach (String fileEntry in uniqueIdEntry.Value)
                    {
                        Trace.WriteLine(" - " + fileEntry);
                    }
                }
            }
        }

        /// <summary>
        /// Returns the first file for uniqueId only if IsModelSupportedByScl accepts it for the
        /// given type, model and version; otherwise, or when the ID is unknown, it returns
        /// String.Empty. Later files with the same ID are not tried.
        /// </summary>
        public String FindTemplateByUniqueId(String devType, String devModelNumber, String devSoftwareVersion, String templatesPath, String uniqueId)
        {
            String retVal = String.Empty;

            InitializeTemplates(templatesPath);

            if (icdFilesDictionary.ContainsKey(uniqueId))
            {
                cSCL icd = new cSCL(icdFilesDictionary[uniqueId][0]);
                String result = IsModelSupportedByScl(devType, devModelNumber, devSoftwareVersion, icd);

                if (String.IsNullOrEmpty(result) == false)
                {
                    retVal = icdFilesDictionary[uniqueId][0];
                }
            }

            return retVal;
        }
        
        /// <summary>
        /// Same cached lookup without the model check.
        /// </summary>
        public String FindTemplateOnlyByUniqueId(String templatesPath, String uniqueId)
        {
            String retVal = String.Empty;

            InitializeTemplates(templatesPath);

            if (icdFilesDictionary.ContainsKey(uniqueId))
            {
                retVal = icdFilesDictionary[uniqueId][0];
            }

            return retVal;
        }

        /// <summary>
        /// Decodes the MCL file and reads the unique ID from its IED details; a missing file or a
        /// failed decode gives String.Empty.
        /// </summary>
        public String GetUniqueIdFromMclFile(String mclFile)
        {
            String uniqueId = String.Empty;
            if(File.Exists(mclFile) == true)
            {
                cMCB mcb = new cMCB();

                cMCLData mclData = new cMCLData();
                cIEDIdentification iedIen = new cIEDIdentification();

                if (mcb.DecodeMCLFromMCB(mclFile, ref mclData, ref iedIen))
                {
                    uniqueId = mclData.IEDDetails.UniqueID;
                }
            }

            return uniqueId;
        }

        /// <summary>
        /// Reads the unique ID with Commons.SclUniqueIdTag, the same tag the template scan uses; a
        /// missing file gives String.Empty.
        /// </summary>
        public String GetUniqueIdFromIcdFile(String icdFile)
        {
            String uniqueId = String.Empty;
            if (File.Exists(icdFile) == true)
            {
                cSCL scl = new cSCL(icdFile);
                uniqueId = scl.GetUniqueID(Commons.SclUniqueIdTag);
            }
            return uniqueId;
        }

        /// <summary>
        /// True only when both files exist, both IDs are non-empty and they are equal under
        /// ordinal, case-sensitive comparison, so two files without IDs never match.
        /// </summary>
        public Boolean CheckUniqueIdMatch(String mclFile, String icdFile)
        {
            Boolean retVal = false;
            if (File.Exists(mclFile) == true && File.Exists(icdFile) == true)
            {
                String mclUniqueId = GetUniqueIdFromMclFile(mclFile);
                String icdUniqueId = GetUniqueIdFromIcdFile(icdFile);

                if (String.IsNullOrEmpty(mclUniqueId) == false && String.IsNullOrEmpty(icdUniqueId) == false)
                {
                    if (String.Equals(mclUniqueId, icdUniqueId))
                    {
                        retVal = true;
                    }
                }
            }
            return retVal;
        }

        /// <summary>
        /// Returns FAILURE when either input file is missing; otherwise it returns the code from
        /// Perform_update, which also fills report. The update is set up for Edition_1 in every
        /// call.
        /// </summary>
        public int ConvertMclFile(String oldMclFile, String newMclFile, String icdFile, ref String report)
        {
            int retVal = CommonsLib.HelperClasses.cConstants.FAILURE;
            if (File.Exists(oldMclFile) == true && File.Exists(icdFile) == true)
            {
                cMCLUpdater converter = new cMCLUpdater(oldMclFile, icdFile, MCLLib.IEC_Edition.Edition_1);
                cMCLData outMclData = new cMCLData();

                retVal = converter.Perform_update(newMclFile, ref report, ref outMclData);
            }
            return retVal;
        }

        /// <summary>
        /// Builds an MCL file from an ICD file: loads it, requires a unique ID and at least one IED
        /// summary, generates MCL data for the first IED, filters it and encodes the result to
        /// newMclFile. Each failed precondition returns FAILURE before encoding starts.
        /// </summary>
        public int CreateMclFile(String newMclFile, String icdFile)
        {
            SetNumberFormat();
            
            if (!File.Exists(icdFile))
            {
                return CommonsLib.HelperClasses.cConstants.FAILURE;
            }

            cSCL scl = null;
            scl = new cSCL(icdFile);

            if (scl == null)
            {
                return CommonsLib.HelperClasses.cConstants.FAILURE;
            }

            String uniqueId = scl.GetUniqueID(Commons.SclUniqueIdTag);
            if (String.IsNullOrEmpty(uniqueId))
            {
                return CommonsLib.HelperClasses.cConstants.FAILURE;
            }

            cIEDIdentification[] iedIdentificationList = scl.GenerateIEDSummary();
            if (iedIdentificationList.Length < 1)
            {
                return CommonsLib.HelperClasses.cConstants.FAILURE;
            }

            cMCL mcl = new cMCL(icdFile);

            // Only the first IED from the summary is used; any further IEDs in the ICD file are
            // ignored.
            cMCLData mclPreConvertData = mcl.GenerateMCLFromSCL(iedIdentificationList[0]);
            cMCLData mclPostConvertData = new cMCLData();
            cMCLFilter filter = new cMCLFilter();
            // The filtered copy, not the generated data, is what gets encoded.
            filter.FilterMCLData(mclPreConvertData, ref mclPostConvertData);
            
            
            cMCB mcb = new cMCB();
            
            if(mcb.EncodeMCLToMCB(mclPostConvertData, iedIdentificationList[0], newMclFile) == true)
            {
                return CommonsLib.HelperClasses.cConstants.SUCCESS;
            }
            
            return CommonsLib.HelperClasses.cConstants.FAILURE;
        }
        
        /// <summary>
        /// Runs SCL_Exporter.exe from exporterPath with the MCL, ICD and target SCL paths, waits up
        /// to 60 s, then sends sclFile through ToPublic. Returns -4 when the config check fails, -3
        /// or -2 when ToPublic throws, SUCCESS when every step completes, and FAILURE when the
        /// process fails to start, times out, throws, or ToPublic returns false.
        /// </summary>
        public int ExportSclFile(String exporterPath, String mclFile, String icdFile, String sclFile, int protocolType)
        {
            // Generate file path & name for SCL_Exporter.exe application
            String sclExporterPath = Path.Combine(exporterPath, "SCL_Exporter.exe");
            
            // Generate command line arguments for SCL_Exporter.exe application
            String arguments = String.Format("-MCL:\"{0}\" -ICD:\"{1}\" -SCL:\"{2}\" -HIDE", EscapeArgument(mclFile), EscapeArgument(icdFile), EscapeArgument(sclFile));

            if(!IsTransformationConfigIsActualAndValid())
            {
                return -4;
            }

            bool retVal = true;
            try
            {
                Process exporterProcess = new System.Diagnostics.Process();

                // Set task with sclExporterPath & arguments
                exporterProcess.StartInfo.FileName = sclExporterPath;
                exporterProcess.StartInfo.Arguments = arguments;
                // Start returns false when no new process was started; the exporter is then not
                // waited for, and FAILURE follows.
                retVal = exporterProcess.Start(); // Start application

                if (retVal == true)
                {
                    // WaitForExit returns false if the exporter is still running after 60 s;
                    // ToPublic is then skipped.
                    retVal = exporterProcess.WaitForExit(60000); // Wait until execution finish (Maximum 60 seconds)

                    if(retVal == true)
                    {
                        String tempLocation = String.Empty;
                        try
                        {
                            retVal = SclMngTransformer.ToPublic(sclFile, ref tempLocation, null, GetDeviceTypeBasedOnProtocol(protocolType));
                        }
                        catch (SclMngTransfromerException)
                        {
                            try
                            {
                                File.Delete(sclFile);
                            }
                            catch { }

                            return -3;
                        }
                        catch (Exception excpt)
                        {
                            try
                            {
                                File.Delete(sclFile);
                            }
                            catch { }

                            Trace.WriteLine(String.Format("SclMngTransformer.ToPublic() failed. Exception occured: {0}", excpt.ToString()));
                            return -2;
                        }

                        // On success the exporter's file is replaced by the transformed copy, and
                        // the whole directory holding tempLocation is deleted recursively.
                        if (retVal == true)
                        {
                            File.Delete(sclFile);
                            File.Copy(tempLocation, sclFile);

                            Directory.Delete(Path.GetDirectoryName(tempLocation), true);
                        }
                        else
                        {
                            retVal = false;
                        }
                    }
                }
            }
            catch (Exception)
            {
                // Failures from starting, waiting or replacing the file end here as FAILURE;
                // exceptions from ToPublic have already returned -3 or -2.
                retVal = false;
            }
            
            return retVal == true ? CommonsLib.HelperClasses.cConstants.SUCCESS : CommonsLib.HelperClasses.cConstants.FAILURE;
        }

        // Escapes embedded quotes and trailing backslashes so a value stays inside its quoted argument.
        private static String EscapeArgument(String value)
        {
            // Null or empty is returned as it is; String.Format then writes an empty quoted
            // argument such as -MCL:"".
            if (String.IsNullOrEmpty(value))
            {
                return value;
            }

            // Each quote gets a backslash and any backslashes just before it are doubled: a"b
            // becomes a\"b, and x\" (one backslash, then a quote) becomes x\\\".
            String escaped = Regex.Replace(value, @"(\\*)""", @"$1$1\""");
            // Trailing backslashes are doubled so they don't escape the closing quote: C:\out\
            // becomes C:\out\\, which the standard Windows argument parser reads back as C:\out\.
            return Regex.Replace(escaped, @"(\\+)$", @"$1$1");
        }
    }
}
