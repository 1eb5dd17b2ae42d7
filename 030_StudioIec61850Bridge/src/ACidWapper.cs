/*
 * Moves binary configuration files to and from a device and converts between binary, CID and
 * exported SCL files, building on the Commons base for connection state, template lookup and
 * result mapping. The public transfer methods store the caller's progress callback in
 * mReportProgressCallback, run a private transfer, then clear it, so progress only reaches the
 * caller during that call. Each transfer sends one request at a time on a cCS103 session and
 * blocks on mSemaphore with TIMEOUT; the response handlers shown here store a result field and
 * release that semaphore. The session is disposed in a finally block, and GetVdewOperationResult
 * then maps the stored results to the returned code.
 */
using System;
using System.Collections.Generic;

using CommunicationsLib;
using SCLLib;
using CommonsLib;
using Studio.Iec61850Bridge.Interface;
using Studio.Iec61850Bridge.Utils;
using System.IO;
using CommonsLib.SclMngWrapper;
using System.Diagnostics;
using CIDLib;

namespace Studio.Iec61850Bridge
{
    /// <summary>
    /// Implements ICidWrapper; the connection fields, login handlers, semaphore, TIMEOUT and lookup
    /// helpers used below are not declared here and come from Commons.
    /// </summary>
    public class ACidWapper : Commons, ICidWrapper
    {
        /// <summary>
        /// Non-null only while a public transfer call runs; Vdew_operation_progress checks it, so
        /// progress reported outside such a call is dropped.
        /// </summary>
        private Action<int> mReportProgressCallback = null;

        /// <summary>
        /// reportProgress is passed by ref but only read; it is stored for the length of the
        /// private SendToDevice call and cleared right after it returns.
        /// </summary>
        public int SendToDevice(String binaryFilePath, Boolean makeActiveConfiguration, ref Action<int> reportProgress)
        {
            int retVal = CommonsLib.HelperClasses.cConstants.FAILURE;

            mReportProgressCallback = reportProgress;

            retVal = SendToDevice(binaryFilePath, makeActiveConfiguration);

            mReportProgressCallback = null;

            return retVal;
        }

        /// <summary>
        /// Returns FAILURE before any state changes when no connection parameters are set, because
        /// the private transfer reads mConnectionParameters.DeviceAddress for every request.
        /// </summary>
        public int ExtractFromDevice(String binaryFilePath, Boolean fromActiveBank, ref Action<int> reportProgress)
        {
            int retVal = CommonsLib.HelperClasses.cConstants.FAILURE;

            if (mConnectionParameters == null)
            {
                return CommonsLib.HelperClasses.cConstants.FAILURE;
            }

            mReportProgressCallback = reportProgress;

            retVal = ExtractFromDevice(binaryFilePath, fromActiveBank);

            mReportProgressCallback = null;

            return retVal;
        }

        /// <summary>
        /// Forwards to the Commons overload with the stored connection parameters, tunnel handle
        /// and both login handlers.
        /// </summary>
        public int SwitchActiveBank()
        {
            return SwitchActiveBank(mConnectionParameters, mTunnelHandle, loginUserHandler, loginAcceptedHandler);
        }

        /// <summary>
        /// Forwards to the Commons lookup, passing devSoftwareVersion along with type and model.
        /// </summary>
        public String FindTemplateByModel(String devType, String devModelNumber, String devSoftwareVersion, String templatesPath)
        {
            String retVal = String.Empty;

            retVal = FindTemplatePathByModel(devType, devModelNumber, devSoftwareVersion, templatesPath);

            return retVal;
        }

        /// <summary>
        /// Forwards to the Commons EnumerateIcdFiles for the given type and model under
        /// templatesPath.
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
        /// Builds a CID file from an ICD template under iedName. SetNumberFormat runs before the
        /// template is read, and any exception from loading or saving becomes FAILURE with no
        /// detail passed to the caller.
        /// </summary>
        public int CreateCidFile(String newCidFile, String icdFile, String iedName)
        {
            SetNumberFormat();

            try
            {
                cCIDCreator cid = new cCIDCreator(icdFile, "V03.1");
                if (cid != null)
                {
                    cid.Save(iedName, newCidFile, true);
                }

                return CommonsLib.HelperClasses.cConstants.SUCCESS;
            }
            catch (Exception exp)
            {
                return CommonsLib.HelperClasses.cConstants.FAILURE;
            }
        }

        /// <summary>
        /// String.Empty is passed in place of devSoftwareVersion, so the software version takes no
        /// part in the check. A non-empty answer from IsModelSupportedByCid counts as verified.
        /// </summary>
        public Boolean IsVerified(String devType, String devModelNumber, String devSoftwareVersion, String pathToCID)
        {
            cSCL icd = new cSCL(pathToCID);
            String result = IsModelSupportedByCid(devType, devModelNumber, String.Empty, icd);

            return !String.IsNullOrEmpty(result);
        }

        /// <summary>
        /// Return codes: -4 when the transformation config check fails, 1 when the export step
        /// fails, -3 when ToPublic throws SclMngTransfromerException, -2 for any other exception
        /// from ToPublic, otherwise SUCCESS.
        /// </summary>
        public int ExportSclFile(String cidFile, String sclFile, int protocolType)
        {
            if(!IsTransformationConfigIsActualAndValid())
            {
                return -4;
            }

            SetNumberFormat();

            // ExportToOtherSCL writes sclFile first; ToPublic then works on that file and hands
            // back the path of its result in tempLocation through the ref argument.
            if (cCIDExport.ExportToOtherSCL(cidFile, sclFile, "V03.1") == true)
            {
                String tempLocation = String.Empty;
                bool retVal = false;

                try
                {
                    retVal = SclMngTransformer.ToPublic(sclFile, ref tempLocation, null, GetDeviceTypeBasedOnProtocol(protocolType));
                }
                catch (SclMngTransfromerException)
                {
                    // The exported file is removed so no half-processed sclFile is left behind; a
                    // failing delete is ignored so the -3 code still reaches the caller.
                    try
                    {
                        File.Delete(sclFile);
                    }
                    catch { }

                    return -3;
                }
                catch(Exception excpt)
                {
                    // Same cleanup as above, but the exception text is traced and -2 is returned.
                    try
                    {
                        File.Delete(sclFile);
                    }
                    catch { }

                    Trace.WriteLine(String.Format("SclMngTransformer.ToPublic() failed. Exception occured: {0}", excpt.ToString()));
                    return -2;
                }

                // Replaces the exported file with the transformed copy, then removes the whole
                // directory that held tempLocation, recursively. When ToPublic returns false, the
                // exported file stays as it is and SUCCESS is still returned.
                if (retVal == true)
                {
                    File.Delete(sclFile);
                    File.Copy(tempLocation, sclFile);

                    Directory.Delete(Path.GetDirectoryName(tempLocation), true);
                }
            }
            else
            {
                return 1;
            }

            return CommonsLib.HelperClasses.cConstants.SUCCESS;
        }

        #region Conversion of file formats

        /// <summary>
        /// Wraps cCIDBin.ConvertBinaryToCID with trace messages; a false result and an exception
        /// both yield false, and the exception text goes to Trace only.
        /// </summary>
        public Boolean ConvertBinaryToCID(String binaryFilePath, String cidFilePath)
        {
            SetNumberFormat();

            try
            {
                Trace.WriteLine(GetMessageWithNamespacePrefix("ACidWapper.ConvertBinaryToCID(string binaryFilePath, string cidFilePath) method starting..."));
                if (cCIDBin.ConvertBinaryToCID(binaryFilePath, cidFilePath) == false)
                {
                    Trace.WriteLine(GetMessageWithNamespacePrefix("ACidWapper.ConvertBinaryToCID(string binaryFilePath, string cidFilePath) method cannot create cid file."));
                    return false;
                }
                Trace.WriteLine(GetMessageWithNamespacePrefix("ACidWapper.ConvertBinaryToCID(string binaryFilePath, string cidFilePath) method finishing."));
                return true;
            }
            catch (Exception exp)
            {
                Trace.WriteLine(GetMessageWithNamespacePrefix(String.Format("ACidWapper.ConvertBinaryToCID(string binaryFilePath, string cidFilePath) exception occured: {0}", exp.ToString())));
                return false;
            }
        }

        /// <summary>
        /// Same as ConvertBinaryToCID in the other direction, with the same false-on-failure and
        /// trace behaviour.
        /// </summary>
        public Boolean ConvertCIDToBinary(String cidFilePath, String binaryFilePath)
        {
            SetNumberFormat();

            try
            {
                Trace.WriteLine(GetMessageWithNamespacePrefix("ACidWapper.ConvertCIDToBinary(string cidFilePath, string binaryFilePath) method starting..."));
                if (cCIDBin.ConvertCIDToBinary(cidFilePath, binaryFilePath) == false)
                {
                    Trace.WriteLine(GetMessageWithNamespacePrefix("ACidWapper.ConvertCIDToBinary(string cidFilePath, string binaryFilePath) method cannot create binary file."));
                    return false;
                }
                Trace.WriteLine(GetMessageWithNamespacePrefix("ACidWapper.ConvertCIDToBinary(string cidFilePath, string binaryFilePath) method finishing."));
                return true;
            }
            catch (Exception exp)
            {
                Trace.WriteLine(GetMessageWithNamespacePrefix(String.Format("ACidWapper.ConvertCIDToBinary(string cidFilePath, string binaryFilePath) exception occured: {0}", exp.ToString())));
                return false;
            }
        }
        #endregion Conversion of file formats

        #region Private methods

        /// <summary>
        /// Reads a configuration bank from the device into binaryFilePath. The steps run in order,
        /// each waiting on mSemaphore: version query, bank details for the active or inactive bank,
        /// then the upload of that bank. A step runs only if the earlier one succeeded.
        /// </summary>
        private int ExtractFromDevice(String binaryFilePath, Boolean fromActiveBank)
        {
            int msgLibResult = CommonsLib.HelperClasses.cConstants.FAILURE;

            if (String.IsNullOrEmpty(binaryFilePath) == true)
            {
                return msgLibResult;
            }

            VdewOperationTypeEnum opType = VdewOperationTypeEnum.DownloadCfg;
            // Both results start as Failure_general, so a value left by an earlier call cannot
            // make a skipped or timed-out step look successful.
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

                // WaitOne returns false on timeout; the result is then forced to failure because
                // the handler did not report in time.
                if (mSemaphore.WaitOne(TIMEOUT, false) == false)
                {
                    mVdewResult = cCS103.eResult.Failure_general;
                }

                if (mVdewResult == cCS103.eResult.Success)
                {
                    if (fromActiveBank == true)
                    {
                        cs.GetActiveBankDetails(mConnectionParameters.DeviceAddress, ref createBankCallbackDel);
                        // Both conditions are needed: a timeout leaves mVdewDetailsResult at the
                        // Failure_general set above, and a failure result delivered in time also
                        // stops the upload.
                        if (mSemaphore.WaitOne(TIMEOUT, false) == true && mVdewDetailsResult == cCS103.eResult.Success)
                        {
                            cs.UploadActiveBank(mConnectionParameters.DeviceAddress, binaryFilePath, ref updCallbackDel, ref updprogressCallbackDel);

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
                            cs.UploadInactiveBank(mConnectionParameters.DeviceAddress, binaryFilePath, ref updCallbackDel, ref updprogressCallbackDel);

                            if (mSemaphore.WaitOne(TIMEOUT, false) == false)
                            {
                                mVdewResult = cCS103.eResult.Failure_general;
                            }
                        }
                    }
                }
            }
            finally
            {
                // Disposal comes before the results are mapped, using the DownloadCfg operation
                // type and both stored results.
                if (cs != null)
                {
                    cs.Dispose();
                    msgLibResult = (int)GetVdewOperationResult(mVdewResult, mVdewDetailsResult, opType);
                }
            }

            return msgLibResult;
        }

        /// <summary>
        /// Writes binaryFilePath to the device: version query, then DownloadConfiguration, then,
        /// when asked and the download succeeded, a separate bank switch. Each request waits on
        /// mSemaphore with TIMEOUT, and a timeout forces mVdewResult to Failure_general.
        /// </summary>
        private int SendToDevice(String binaryFilePath, Boolean makeConfigurationActive)
        {
            int msgLibResult = CommonsLib.HelperClasses.cConstants.FAILURE;

            if (String.IsNullOrEmpty(binaryFilePath) == true)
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

                if (loginUserHandler != null)
                {
                    cs.SetLoginRequiredHandler(loginUserHandler.Invoke);
                }

                if (loginAcceptedHandler != null)
                {
                    cs.SetLoginAcceptedHandler(loginAcceptedHandler.Invoke);
                }

                cs.GetMCLVersion(mConnectionParameters.DeviceAddress, ref prepareBankCallbackDel);

                if (mSemaphore.WaitOne(TIMEOUT, false) == false)
                {
                    mVdewResult = cCS103.eResult.Failure_general;
                }

                if (mVdewResult == cCS103.eResult.Success)
                {
                    cs.DownloadConfiguration(mConnectionParameters.DeviceAddress, binaryFilePath, ref updCallbackDel, ref updprogressCallbackDel);

                    if (mSemaphore.WaitOne(TIMEOUT, false) == true)
                    {
                        if (mVdewResult == cCS103.eResult.Success)
                        {
                            if (makeConfigurationActive == true)
                            {
                                // Activation goes through the public SwitchActiveBank, which
                                // passes the stored connection parameters to the Commons overload
                                // rather than using cs.
                                SwitchActiveBank();
                            }
                        }
                    }
                    else
                    {
                        mVdewResult = cCS103.eResult.Failure_general;
                    }
                }

            }
            finally
            {
                if (cs != null)
                {
                    cs.Dispose();
                    // The result is mapped with UploadCfg even when activation was requested.
                    msgLibResult = (int)GetVdewOperationResult(mVdewResult, mVdewDetailsResult, opType);
                }
            }

            return msgLibResult;
        }

        /// <summary>
        /// Passed to cCS103 as the progress delegate; it forwards values only while a public
        /// transfer call has set mReportProgressCallback.
        /// </summary>
        private void Vdew_operation_progress(int progress)
        {
            if (mReportProgressCallback != null)
            {
                mReportProgressCallback(progress);
            }
        }

        /// <summary>
        /// Stores the bank-details result and releases mSemaphore so the waiting step continues;
        /// exceptions are swallowed so none propagates into the cCS103 code that invoked the
        /// delegate.
        /// </summary>
        private void Vdew_details_response(cCS103.eResult result, ref string bankID, ref string bankVersion)
        {
            try
            {
                this.mVdewDetailsResult = result;

                if (mSemaphore != null)
                {
                    mSemaphore.Release();
                }
            }
            catch (Exception) { }
        }

        /// <summary>
        /// Stores the version-query result in mVdewResult and releases mSemaphore; every transfer
        /// waits on this step first and checks the value it leaves.
        /// </summary>
        private void Vdew_mclVersion_response(cCS103.eResult result, string version)
        {
            try
            {
                this.mVdewResult = result;

                if (mSemaphore != null)
                {
                    mSemaphore.Release();
                }
            }
            catch (Exception) { }
        }

        /// <summary>
        /// Method adding namespace to the message.
        /// </summary>
        /// <param name="message">String message to add prefix with namespace name.</param>
        /// <returns>Formated message.</returns>
        private String GetMessageWithNamespacePrefix(String message)
        {
            String formatedMessage = String.Empty;

            // get calling method details dynamically
            StackTrace stackTrace = new StackTrace();
            // Frame 1 is the direct caller, so the prefix names the method that called this
            // helper, not the helper itself.
            var parameters = stackTrace.GetFrame(1).GetMethod().GetParameters();
            string methodNameSpaceName = typeof(ACidWapper).Namespace;
            string methodClassName = "ACidWapper";
            string methodName = stackTrace.GetFrame(1).GetMethod().Name;
            String methodParameters = "";
            foreach (var parameter in parameters)
            {
                methodParameters += ", " + parameter.ParameterType?.ToString() + " " + parameter.Name;
            }
            // Strips the leading ", " added before the first parameter. The caller must have at
            // least one parameter: with none, Remove(0, 2) on an empty string throws
            // ArgumentOutOfRangeException.
            methodParameters = methodParameters.Remove(0, 2);

            // Called from ConvertBinaryToCID, this gives
            // "Studio.Iec61850Bridge.ACidWapper.ConvertBinaryToCID(System.String binaryFilePath,
            // System.String cidFilePath) : " followed by the message.
            formatedMessage = String.Format("{0}.{1}.{2}({3}) : {4}", methodNameSpaceName, methodClassName, methodName, methodParameters, message);

            return formatedMessage;
        }
        #endregion Private methods
    }

}
