/*
 * Wraps an unmanaged Modbus settings handle, held in m_FileId, where any value of zero or more
 * means a file is open and -1 means none. Write, ConvertTo and the header store and load first
 * check that the Modbus bridge library is initialized, then make sure a handle is open. They
 * convert managed strings to ANSI buffers, call AModbusDll, free the buffers and turn the
 * library's negative codes into the nonnegative Error values. Calls that use the handle are
 * bracketed by EnterMonitorSection and ExitMonitorSection. Dispose releases the handle, resets the
 * library's model id and gives back a restricted-read slot if IsReadPermited granted one.
 */
using System;
using System.IO;
using System.Diagnostics;
using System.Runtime.InteropServices;
using System.Text;
using Studio.Data.Driver;
using Studio.Data.Driver.File;
using Studio.Data.Driver.Modbus;
using Studio.Data.Library;
using Studio.Data.Model.Configuration;
using Studio.Logger;
using System.Data;
using Melrovex.Globalization;

namespace Studio.Data.Driver.File.Modbus
{
    public partial class AModbusFile : AFileHeadered
    {
        /// <summary>
        /// Result codes returned by this class's int methods. Only Ok is set explicitly, so the
        /// rest count up from 1 in declaration order and end with OperationCancelled at 11. The
        /// unmanaged library uses negative codes instead, so callers can tell the two apart by
        /// sign.
        /// </summary>
        public enum Error
        {
            Ok = 0,
            LibraryNotInitialized,
            InvalidInputParams,
            InternalError,
            ReadSettings,
            WriteSettings,
            Conversion,
            NotOpened,
            ExtractingSettings,
            MaxReadFilesAchieved,
            NoDatamodelInstalled,
            OperationCancelled
        }

        /// <summary>
        /// Set by IsReadPermited when a read is granted. A true value makes DisposeManagedResources
        /// call DecreaseCounter on mReadMonitor, so the slot taken for a restricted read is given
        /// back exactly once, at dispose.
        /// </summary>
        private bool mDecreaseMaxReadCounter;
        private AFileRestricted mReadMonitor;
        /// <summary>
        /// Created in the constructor and disposed and set to null in DisposeManagedResources, so
        /// CompatibleModelsList returns null after disposal.
        /// </summary>
        private ACompatibleModels mCompatibleModelsList;
        /// <summary>
        /// Handle into the unmanaged settings library; IsOpened treats every value of zero or more
        /// as open. The constructor sets it to -1, and ReleaseDescriptor sets it back to -1 only
        /// after a successful destroy.
        /// </summary>
        public int m_FileId;
        private int mGroupAmount;

        [System.Runtime.ExceptionServices.HandleProcessCorruptedStateExceptions]
        protected override void Dispose([MarshalAs(UnmanagedType.U1)] bool disposing)
        {
            // A true flag means an explicit Dispose call, which cleans up managed and unmanaged
            // state. A false flag cleans up only the unmanaged handle. In both branches the base
            // Dispose runs in a finally block, so the base class is cleaned up even if this
            // class's cleanup throws.
            if (disposing)
                try
                {
                    DisposeManagedResources();
                }
                finally
                {
                    base.Dispose(true);
                }
            else
                try
                {
                    ReleaseUnmanagedResources();
                }
                finally
                {
                    base.Dispose(false);
                }
        }

        /// <summary>
        /// Order matters here. The model list is dropped first and the handle is released next. The
        /// read counter is decremented last, and only when IsReadPermited recorded a granted
        /// restricted read, so a denied or unrestricted read never lowers the counter.
        /// </summary>
        private void DisposeManagedResources()
        {
            // Free all references to AModbusCompatibleModelItem.
            IDisposable disposable = mCompatibleModelsList as IDisposable;
            disposable?.Dispose();
            mCompatibleModelsList = null;

            ReleaseUnmanagedResources();

            if (mDecreaseMaxReadCounter)
                mReadMonitor.DecreaseCounter();
        }

        /// <summary>
        /// Shared by both dispose paths. An exception from resetting the model id is only traced,
        /// so finalization and Dispose carry on.
        /// </summary>
        private void ReleaseUnmanagedResources()
        {
            Debug.WriteLine("AModbusFile::!AModbusFile(): Info: Started...");

            // Does nothing when no handle is open, so calling this a second time or on a file that
            // was never opened is harmless.
            ReleaseDescriptor();

            try
            {
                AModbusDll.ModbusResetModelId();
            }
            catch (Exception ex)
            {
                Debug.WriteLine("Studio::Data::Driver::File::Modbus::AModbusFile::!AModbusFile(): " + ex.Message);
            }
            Debug.WriteLine("AModbusFile::!AModbusFile(): Info: Finished.");
        }

        public AModbusFile()
        {
            // Marks the object as not opened until a handle is assigned, so IsOpened returns false
            // at first.
            m_FileId = -1;

            // The success flag is set only after every allocation completes. If any constructor
            // throws, the finally block runs base.Dispose(true) before the exception reaches the
            // caller, because the caller never gets an object it could dispose.
            bool success = false;
            try
            {
                m_pSettings = new AModbusSettingsGroup();
                mCompatibleModelsList = new ACompatibleModels();

                mReadMonitor = new AFileRestricted();
                mDecreaseMaxReadCounter = false;

                success = true;
            }
            finally
            {
                if (!success)
                    base.Dispose(true);
            }
        }        

        public override int Read()
        {
            // Forwards to the Read(bool) overload with true.
            return Read(true);
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public bool IsReadPermited(
            [MarshalAs(UnmanagedType.U1)] bool readRestricted)
        {
            // Only a granted request updates the flag. For example, a granted call with true sets
            // it to true so Dispose decrements the counter, while a denied call leaves whatever an
            // earlier call stored.
            bool readingPermited = mReadMonitor.IsReadPermited(readRestricted);

            if (readingPermited == true)
                mDecreaseMaxReadCounter = readRestricted;

            return readingPermited;
        }

        /// <summary>
        /// Wraps the shared AModbusMonitor section. Every caller here pairs it with
        /// ExitMonitorSection in a finally block, so the section is left on each return and
        /// exception path.
        /// </summary>
        protected void EnterMonitorSection()
        {
            AModbusMonitor.EnterMonitorSection();
        }

        protected void ExitMonitorSection()
        {
            AModbusMonitor.ExitMonitorSection();
        }

        /// <summary>
        /// Returns Error.Ok when the file was already open or Open succeeds. If Open fails,
        /// ReadSettings is returned and the failure is written to the Modbus log.
        /// </summary>
        protected int RequiredOpenedFile()
        {
            int returnCode = (int)Error.Ok;
            if (IsOpened() == false)
            {
                // The model id is read only to be traced before the open attempt.
                int netModelId = ModelID;
                Debug.WriteLine("Studio::Data::Driver::File::Modbus::AModbusFile::RequiredOpenedFile(): " + "Before Read() the ModelId is: " + netModelId);

                // Whatever non-Ok code Open returns is not passed on; the caller only sees
                // ReadSettings.
                if (Open() != (int)Error.Ok)
                {
                    Debug.WriteLine("Studio::Data::Driver::File::Modbus::AModbusFile::RequiredOpenedFile(): " + "Read() failed.");

                    AModbusLog.LogError(LanguageResources.GetString("ReadingFileFailed"));

                    returnCode = (int)Error.ReadSettings;
                }
                else
                {
                    returnCode = (int)Error.Ok;
                }
            }
            return returnCode;
        }

        /// <summary>
        /// Turns an unmanaged library code into a localized entry in the Modbus log. Codes without
        /// a case fall to default. For example, -13 or a positive value logs "UnsupportedError".
        /// </summary>
        protected void LogToModbusLog(int iRetCode)
        {
            switch (iRetCode)
            {
                case -20: //cancel
                    AModbusLog.LogError(LanguageResources.GetString("OperationCancelled"));
                    break;

                case -19: //MODBUS_ERR_SETTINGS_CHANGED
                    AModbusLog.LogError(LanguageResources.GetString("SettingsAreChangedDuringSendingSettings"));
                    break;

                case -18: //MODBUS_ERR_FINALIZATION_FAILED
                    AModbusLog.LogError(LanguageResources.GetString("FinalizationProblemDuringSendingSettings"));
                    break;

                case -17: //MODBUS_ERR_INITIALIZATION_FAILED
                    AModbusLog.LogError(LanguageResources.GetString("InitializationProblemDuringSendingSettings"));
                    break;

                case -16: //MODBUS_ERR_TRANSMISSION_FAILED
                    AModbusLog.LogError(LanguageResources.GetString("SendigFileOrCommunicationProblem"));
                    break;

                case -15: //MODBUS_ERR_INCOMPATIBLE_SETTINGS
                    AModbusLog.LogError(LanguageResources.GetString("DeviceIsNotCompatible"));
                    break;

                case -14: //MODBUS_ERR_COMMUNICATION
                    AModbusLog.LogError(LanguageResources.GetString("CommunicationProblem"));
                    break;

                case -12: //MODBUS_ERR_INTERNAL:
                    AModbusLog.LogError(LanguageResources.GetString("InternalError"));
                    break;

                case -8: //MODBUS_ERR_SLAVE_DEVICE
                    AModbusLog.LogError(LanguageResources.GetString("EquipmentProblem"));
                    break;

                default:
                    AModbusLog.LogError(LanguageResources.GetString("UnsupportedError"));
                    break;
            }
        }

        /// <summary>
        /// Saves the open handle's settings to FilePath combined with FileName. The monitor section
        /// is entered before anything else and released in the outer finally, so each early return
        /// inside the try also leaves the section. The file must already be open, because this
        /// method does not call Open.
        /// </summary>
        public override unsafe int Write()
        {
            try
            {
                EnterMonitorSection();

                DateTime start = DateTime.Now;
                Debug.Write(start.ToLongTimeString());
                Debug.WriteLine(" Studio::Data::Driver::File::Modbus::AModbusFile::Write()...");
                Debug.Indent();

                if (DriverManager.GetInstance().ModbusBridgeInitialized == false)
                {
                    Debug.WriteLine("Studio::Data::Driver::File::Modbus::AModbusFile::Write(): " + "ModbusBridge library is not initialized.");
                    
                    Debug.Unindent();
                    DateTime stop1 = DateTime.Now;
                    Debug.Write(stop1.ToLongTimeString());
                    Debug.WriteLine(" " + "Studio::Data::Driver::File::Modbus::AModbusFile::Write" + "() end.");
                    Debug.Flush();
                    return (int)Error.LibraryNotInitialized;
                }

                // Convert.ToByte turns the bool into 1 or 0 for the assertion. Debug.Assert only
                // fires in debug builds, so an empty path or name does not stop the save in
                // release builds.
                byte pathValid = Convert.ToByte(!String.IsNullOrEmpty(FilePath));
                Debug.Assert(pathValid != 0, "FilePath empty.");

                byte fileValid = Convert.ToByte(!String.IsNullOrEmpty(FileName));
                Debug.Assert(fileValid != 0, "FileName empty.");

                if (IsOpened() == false)
                {
                    Debug.WriteLine("Studio::Data::Driver::File::Modbus::AModbusFile::Write(): " + "File descriptor is invalid.");

                    Debug.Unindent();
                    DateTime stop2 = DateTime.Now;
                    Debug.Write(stop2.ToLongTimeString());
                    Debug.WriteLine(" " + "Studio::Data::Driver::File::Modbus::AModbusFile::Write" + "() end.");
                    Debug.Flush();
                    return (int)Error.InvalidInputParams;
                }

                // Builds the setting descriptions and stores the header comment into the handle
                // before the save, so the saved file contains them.
                SettingsDescriptionsBuild();
                FileHeaderDescriptionStore();

                int iRet = 0;

                // The ANSI path buffer is freed in the finally block even if ModbusSettingsSave
                // throws, and the pointer is set to null afterwards.
                sbyte* pFilePath = Module1.ToAnsiPath(Path.Combine(FilePath, FileName));
                try
                {
                    iRet = AModbusDll.ModbusSettingsSave(FileId, pFilePath);
                }
                finally
                {
                    Module1.@delete((void*)pFilePath, 1u);
                    pFilePath = null;
                }

                // The save code is normalized. 0 stays 0, -1 stays -1, and any other value is
                // traced and replaced with -1, so the check below only has to test for nonzero.
                if (iRet == -1)// MODBUS_FAIL
                {
                    Debug.WriteLine("Studio::Data::Driver::File::Modbus::AModbusFile::Write(): " + "AModbusDll::pSettings->bSetFileDatas() failed [MODBUS_FAIL].");
                }
                else if (iRet != 0) //MODBUS_OK
                {
                    Debug.WriteLine("Studio::Data::Driver::File::Modbus::AModbusFile::Write(): " + "AModbusDll::getMdbSettings() failed [" + iRet + "].");
                    iRet = -1;
                }
                else
                {
                    Debug.WriteLine("Studio::Data::Driver::File::Modbus::AModbusFile::Write(): " + "File saved [MODBUS_OK].");
                }

                if (iRet != 0)
                {
                    Debug.Unindent();
                    DateTime stop3 = DateTime.Now;
                    Debug.Write(stop3.ToLongTimeString());
                    Debug.WriteLine(" " + "Studio::Data::Driver::File::Modbus::AModbusFile::Write" + "() end.");
                    Debug.Flush();
                    return (int)Error.WriteSettings;
                }
            }
            finally
            {
                ExitMonitorSection();
            }

            Debug.Unindent();
            DateTime stop = DateTime.Now;
            Debug.Write(stop.ToLongTimeString());
            Debug.WriteLine(" " + "Studio::Data::Driver::File::Modbus::AModbusFile::Write" + "() end.");
            Debug.Flush();
            return (int)Error.Ok;
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public override bool AllowSettingsSend(ASettingElement[] elements)
        {
            return true;
        }

        /// <summary>
        /// Runs the regular Download between timing trace lines and returns its code unchanged.
        /// </summary>
        public override int DownloadFast()
        {
            DateTime start = DateTime.Now;
            Debug.Write(start.ToLongTimeString());
            Debug.WriteLine(" Studio::Data::Driver::File::Modbus::AModbusFile::DownloadFast()...");
            Debug.Indent();

            int ret = Download();

            Debug.Unindent();
            DateTime stop = DateTime.Now;
            Debug.Write(stop.ToLongTimeString());
            Debug.WriteLine(" " + "Studio::Data::Driver::File::Modbus::AModbusFile::DownloadFast" + "() end.");
            Debug.Flush();
            return ret;
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public override bool AllowSettingsExtract(ASettingElement[] elements)
        {
            return true;
        }

        /// <summary>
        /// Asks the library for the settings template file name that matches a type and a model. A
        /// null argument is passed as a null pointer rather than converted. An exception from the
        /// library call is only traced, and a null result pointer also leaves the result empty, so
        /// callers get an empty string in either case. Both ANSI buffers are freed in the finally
        /// block.
        /// </summary>
        public static unsafe string GetDataModelFullName(string type, string model)
        {
            string name = string.Empty;
            Exception exc = null;

            sbyte* pTemp1;
            if (type == null)
            {
                pTemp1 = null;
            }
            else
            {
                pTemp1 = Module1.ToAnsiString(type);
            }

            sbyte* pTemp2;
            if (model == null)
            {
                pTemp2 = null;
            }
            else
            {
                pTemp2 = Module1.ToAnsiString(model);
            }

            try
            {
                sbyte* pName = AModbusDll.ModbusGetSettingsTemplateFile(pTemp1, pTemp2);
                if (pName != null)
                {
                    // The string(sbyte*) constructor copies the characters up to the first zero
                    // byte into a managed string.
                    name = new string(pName);
                }
            }
            catch (Exception ex)
            {
                exc = ex;

                Debug.WriteLine(exc.ToString());
            }
            finally
            {
                Module1.FreeAnsiString(pTemp1);
                Module1.FreeAnsiString(pTemp2);
            }
            return name;
        }

        /// <summary>
        /// Returns the localized "InformationNotAvailable" text when a template exists for the type
        /// and model, and an empty string when none is found. So an empty result means "no
        /// template" rather than "no supplier".
        /// </summary>
        public static string GetDataModelSupplierName(string type, string model)
        {
            string supplierName = string.Empty;
            if (!string.IsNullOrEmpty(GetDataModelFullName(type, model)))
            {
                supplierName = LanguageResources.GetString("InformationNotAvailable");
            }
            return supplierName;
        }

        /// <summary>
        /// Destroys the unmanaged handle if one is open. nRet starts at -1, so a destroy call that
        /// throws is treated as an unknown error. Only a return of 0 resets m_FileId to -1. Any
        /// other result leaves the id in place, and IsOpened stays true.
        /// </summary>
        public override void ReleaseDescriptor()
        {
            int nRet = -1;

            if (IsOpened() == true)
            {
                try
                {
                    EnterMonitorSection();

                    nRet = AModbusDll.ModbusSettingsDestroy(FileId);
                }
                catch (Exception ex)
                {
                    Debug.WriteLine(ex.Message);
                    Debug.WriteLine("AModbusDll::ModbusSettingsDestroy() failed.");
                }
                finally
                {
                    ExitMonitorSection();
                }

                if (nRet == -3) //MODBUS_ERR_INVALID_PARAMETER
                    Debug.WriteLine("ModbusBridgeEnv::GetInstance()->destroySettings() failed [MODBUS_ERR_INVALID_PARAMETER].");
                else if (nRet != 0) //MODBUS_OK
                    Debug.WriteLine("Unknown error from AModbusDll::ModbusSettingsDestroy().");
                else
                {
                    m_FileId = -1;
                    Debug.WriteLine("Descriptor released.");
                }
            }
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public override bool IsOpened()
        {
            // Any nonnegative id counts as open. -1, set by the constructor and by a successful
            // ReleaseDescriptor, means no handle.
            return FileId >= 0;
        }

        /// <summary>
        /// Always false, so operations on this file type need a data model.
        /// </summary>
        public override bool AllowOperationWithoutModel
        {
            [return: MarshalAs(UnmanagedType.U1)]
            get { return false; }
        }

        public int FileId
        {
            get { return m_FileId; }
        }

        protected ACompatibleModels CompatibleModelsList
        {
            get { return mCompatibleModelsList; }
        }

        public override string GetLanguageFromFile()
        {
            // Builds the full path from FilePath and FileName and hands it to the static overload.
            string strFileFullPath = Path.Combine(FilePath, FileName);
            return GetLanguageFromFile(strFileFullPath);
        }

        #region Methods
        /// <summary>
        /// The path argument is never read. After the start and end trace lines the method returns
        /// "English" for every input.
        /// </summary>
        public static string GetLanguageFromFile(string strFileFullPath)
        {
            DateTime start = DateTime.Now;
            Debug.Write(start.ToLongTimeString());
            Debug.WriteLine(" Studio::Data::Driver::File::Modbus::AModbusFile::GetLanguageFromFile()...");
            Debug.Indent();

            Debug.Unindent();
            DateTime _stop = DateTime.Now;
            Debug.Write(_stop.ToLongTimeString());
            Debug.WriteLine(" " + "Studio::Data::Driver::File::Modbus::AModbusFile::GetLanguageFromFile" + "() end.");
            Debug.Flush();
            
            return "English";
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public override bool CheckModelMatch(DataDevice device)
        {
            // Model names match when either one contains the other. For example, Model "AB12" and
            // device.Model "AB12-E" match because the device name contains the file's model, and
            // the reverse case matches as well.
            return Model.Contains(device.Model) || device.Model.Contains(Model);
        }

        /// <summary>
        /// Fills pParent from the menu iterator in two steps: menu items first, then submenus. If
        /// the items step returns nonzero, the submenus are not created and InternalError is
        /// returned. The submenu step's result does not change the Ok return.
        /// </summary>
        public unsafe int CreateItemsAndSubMenus(ASettingsGroup pParent, ModbusMenuIterator* pMenuIter)
        {
            if (DriverManager.GetInstance().ModbusBridgeInitialized == false)
            {
                Debug.WriteLine("Studio::Data::Driver::File::Modbus::AModbusFile::CreateItemsAndSubMenus(): " + "ModbusBridge library is not initialized.");

                Debug.Unindent();
                DateTime stop = DateTime.Now;
                Debug.Write(stop.ToLongTimeString());
                Debug.WriteLine(" " + "Studio::Data::Driver::File::Modbus::AModbusFile::CreateItemsAndSubMenus" + "() end.");
                Debug.Flush();
                return (int)Error.LibraryNotInitialized;
            }

            if (CreateMenuItems(pParent, pMenuIter) != 0)
            {
                Debug.WriteLine("Studio::Data::Driver::File::Modbus::AModbusFile::CreateItemsAndSubMenus(): " + "CreateMenuItems() failed.");
                return (int)Error.InternalError;
            }
            CreateSubMenus(pParent, pMenuIter);
            return (int)Error.Ok;
        }

        /// <summary>
        /// Converts the current settings into the format of a compatible model and writes them to
        /// strDstConvertedFilePath. The whole method runs inside the monitor section, and the outer
        /// finally leaves it on each return. An empty destination path or a null item returns
        /// InvalidInputParams, and the library is not called.
        /// </summary>
        public unsafe int ConvertTo(ACompatibleModelItem item, string strDstConvertedFilePath)
        {
            try
            {
                EnterMonitorSection();

                DateTime start = DateTime.Now;
                Debug.Write(start.ToLongTimeString());
                Debug.WriteLine(" Studio::Data::Driver::File::Modbus::AModbusFile::ConvertTo()...");
                Debug.Indent();

                if (DriverManager.GetInstance().ModbusBridgeInitialized == false)
                {
                    Debug.WriteLine("Studio::Data::Driver::File::Modbus::AModbusFile::ConvertTo(): " + "ModbusBridge library is not initialized.");

                    Debug.Unindent();
                    DateTime stop1 = DateTime.Now;
                    Debug.Write(stop1.ToLongTimeString());
                    Debug.WriteLine(" " + "Studio::Data::Driver::File::Modbus::AModbusFile::ConvertTo" + "() end.");
                    Debug.Flush();
                    return (int)Error.LibraryNotInitialized;
                }

                if (!string.IsNullOrEmpty(strDstConvertedFilePath) && null != item)
                {
                    int iRet = 0;

                    // Records whether this call opened the file, so the handle can be released
                    // again afterwards and a file that was closed on entry is closed again on
                    // exit.
                    bool closeAfterConvert = false;
                    
                    if (IsOpened() == false)
                    {
                        iRet = Open();
                        if (iRet != (int)Error.Ok)
                        {
                            Debug.WriteLine("Studio::Data::Driver::File::Modbus::AModbusFile::ConvertTo(): " + "Opening file filed.");
                            Debug.Unindent();
                            DateTime stop2 = DateTime.Now;
                            Debug.Write(stop2.ToLongTimeString());
                            Debug.WriteLine(" " + "Studio::Data::Driver::File::Modbus::AModbusFile::ConvertTo" + "() end.");
                            Debug.Flush();
                            return (int)Error.ReadSettings;
                        }
                        closeAfterConvert = true;
                    }

                    sbyte* pDstConvertedFilePath = null;
                    try
                    {
                        pDstConvertedFilePath = Module1.ToAnsiPath(strDstConvertedFilePath);
                    }
                    catch (Exception exc)
                    {
                        Debug.WriteLine("Studio::Data::Driver::File::Modbus::AModbusFile::ConvertTo(): " + exc.Message);
                        Debug.WriteLine("Studio::Data::Driver::File::Modbus::AModbusFile::ConvertTo(): " + "MelrovexUtils::StringConverter::StringToChar() failed.");
                        // The ANSI conversion failed. Any handle opened by this call is released
                        // before InternalError is returned.
                        if (closeAfterConvert)
                            ReleaseDescriptor();

                        Debug.Unindent();
                        DateTime stop3 = DateTime.Now;
                        Debug.Write(stop3.ToLongTimeString());
                        Debug.WriteLine(" " + "Studio::Data::Driver::File::Modbus::AModbusFile::ConvertTo" + "() end.");
                        Debug.Flush();
                        return (int)Error.InternalError;
                    }

                    // Preset to -1 so a library call that throws counts as a failed conversion.
                    iRet = -1;
                    try
                    {
                        iRet = AModbusDll.ModbusConvertSettingsFile(m_FileId, item.mIdx, pDstConvertedFilePath);
                    }
                    catch (Exception exc)
                    {
                        Debug.WriteLine("Studio::Data::Driver::File::Modbus::AModbusFile::ConvertTo(): " + exc.Message);
                    }
                    // Codes 0 and 1 skip this failure trace. Only 0 leads to Ok further down, so a
                    // return of 1 still ends in Error.Conversion.
                    if ((int)Error.Ok != iRet && 1 != iRet)
                    {
                        Debug.WriteLine("Studio::Data::Driver::File::Modbus::AModbusFile::ConvertTo(): " + "AModbusDll::" + "ModbusConvertSettingsFile( this->m_FileId, item->mIdx, pDstConvertedFilePath )" + " failed [" + iRet + "].");
                    }

                    // The handle is released before the path buffer is freed and before the result
                    // is examined, so a handle this call opened never stays open, whatever the
                    // outcome.
                    if (closeAfterConvert)
                        ReleaseDescriptor();

                    Module1.FreeAnsiString(pDstConvertedFilePath);
                    pDstConvertedFilePath = null;

                    if (iRet == 0)//MODBUS_OK
                    {
                        Debug.Unindent();
                        DateTime stop4 = DateTime.Now;
                        Debug.Write(stop4.ToLongTimeString());
                        Debug.WriteLine(" " + "Studio::Data::Driver::File::Modbus::AModbusFile::ConvertTo" + "() end.");
                        Debug.Flush();
                        return (int)Error.Ok;
                    }
                    Debug.WriteLine("Studio::Data::Driver::File::Modbus::AModbusFile::ConvertTo(): " + "ModbusSetConvertSettingsFile() failed.");
                    Debug.Unindent();
                    DateTime stop5 = DateTime.Now;
                    Debug.Write(stop5.ToLongTimeString());
                    Debug.WriteLine(" " + "Studio::Data::Driver::File::Modbus::AModbusFile::ConvertTo" + "() end.");
                    Debug.Flush();
                    return (int)Error.Conversion;
                }
                Debug.WriteLine("Studio::Data::Driver::File::Modbus::AModbusFile::ConvertTo(): " + "strModel, strType or strConvertedFilePath is null or empty;");

                Debug.Unindent();
                DateTime stop = DateTime.Now;
                Debug.Write(stop.ToLongTimeString());
                Debug.WriteLine(" " + "Studio::Data::Driver::File::Modbus::AModbusFile::ConvertTo" + "() end.");
                Debug.Flush();
                return (int)Error.InvalidInputParams;
            }
            finally
            {
                ExitMonitorSection();
            }
        }
        #endregion

        #region Auxiliary Methods

        /// <summary>
        /// Copies UserHeaderDescription into the open handle as the user comment. A null
        /// description returns InternalError, while an empty string is still converted and stored.
        /// The ANSI conversion happens before the monitor section is entered, so if it fails the
        /// method returns without taking the section.
        /// </summary>
        protected override unsafe int FileHeaderDescriptionStore()
        {
            DateTime start = DateTime.Now;
            Debug.Write(start.ToLongTimeString());
            Debug.WriteLine(" Studio::Data::Driver::File::Modbus::AModbusFile::FileHeaderDescriptionStore()...");
            Debug.Indent();

            if (DriverManager.GetInstance().ModbusBridgeInitialized == false)
            {
                Debug.WriteLine("Studio::Data::Driver::File::Modbus::AModbusFile::FileHeaderDescriptionStore(): " + "ModbusBridge library is not initialized.");

                Debug.Unindent();
                DateTime stop = DateTime.Now;
                Debug.Write(stop.ToLongTimeString());
                Debug.WriteLine(" " + "Studio::Data::Driver::File::Modbus::AModbusFile::FileHeaderDescriptionStore" + "() end.");
                Debug.Flush();
                return (int)Error.LibraryNotInitialized;
            }

            if (IsOpened() == false)
            {
                Debug.WriteLine("Studio::Data::Driver::File::Modbus::AModbusFile::FileHeaderDescriptionStore(): " + "File is not opened. FileId = " + FileId);

                Debug.Unindent();
                DateTime stop1 = DateTime.Now;
                Debug.Write(stop1.ToLongTimeString());
                Debug.WriteLine(" " + "Studio::Data::Driver::File::Modbus::AModbusFile::FileHeaderDescriptionStore" + "() end.");
                Debug.Flush();
                return (int)Error.InvalidInputParams;
            }

            string userHeaderDescription = UserHeaderDescription;
            if (null == userHeaderDescription)
            {
                Debug.WriteLine("Studio::Data::Driver::File::Modbus::AModbusFile::FileHeaderDescriptionStore(): " + "UserHeaderDescription is null - value not saved.");

                Debug.Unindent();
                DateTime stop2 = DateTime.Now;
                Debug.Write(stop2.ToLongTimeString());
                Debug.WriteLine(" " + "Studio::Data::Driver::File::Modbus::AModbusFile::FileHeaderDescriptionStore" + "() end.");
                Debug.Flush();
                return (int)Error.InternalError;
            }

            // Preset to -1, and set to -1 again inside the section, so an exception from the
            // library call leaves a failure code.
            int iRet = -1;

            sbyte* pComment = null;
           
            try
            {
                pComment = Module1.ToAnsiComment(userHeaderDescription);
            }
            catch (Exception exc)
            {
                Debug.WriteLine("Studio::Data::Driver::File::Modbus::AModbusFile::FileHeaderDescriptionStore(): " + exc.Message);
                Debug.WriteLine("Studio::Data::Driver::File::Modbus::AModbusFile::FileHeaderDescriptionStore(): " + "MelrovexUtils::StringConverter::StringToChar() failed.");
                Debug.Unindent();
                DateTime stop3 = DateTime.Now;
                Debug.Write(stop3.ToLongTimeString());
                Debug.WriteLine(" " + "Studio::Data::Driver::File::Modbus::AModbusFile::FileHeaderDescriptionStore" + "() end.");
                Debug.Flush();
                return (int)Error.InternalError;
            }

            try
            {
                EnterMonitorSection();

                iRet = -1;
                try
                {
                    iRet = AModbusDll.ModbusSettingsSetUserComment(FileId, pComment);
                }
                catch (Exception exc)
                {
                    Debug.WriteLine("Studio::Data::Driver::File::Modbus::AModbusFile::FileHeaderDescriptionStore(): " + exc.Message);
                }

                // As in ConvertTo, codes 0 and 1 skip the trace. The check after the finally block
                // accepts only 0, so 1 still returns WriteSettings.
                if ((int)Error.Ok != iRet && 1 != iRet)
                {
                    Debug.WriteLine("Studio::Data::Driver::File::Modbus::AModbusFile::FileHeaderDescriptionStore(): " + "AModbusDll::" + "ModbusSettingsSetUserComment( this->FileId, pComment )" + " failed [" + iRet + "].");
                }
            }
            finally
            {
                // The comment buffer is freed and the monitor section is left together in the
                // finally block, so both happen whether or not the library call throws.
                Module1.FreeAnsiString(pComment);

                ExitMonitorSection();
            }
            
            if (iRet != (int)Error.Ok) // MODBUS_OK
            {
                Debug.WriteLine("Studio::Data::Driver::File::Modbus::AModbusFile::FileHeaderDescriptionStore(): " + "ModbusSettingsSetUserComment() failed.");

                Debug.Unindent();
                DateTime stop4 = DateTime.Now;
                Debug.Write(stop4.ToLongTimeString());
                Debug.WriteLine(" " + "Studio::Data::Driver::File::Modbus::AModbusFile::FileHeaderDescriptionStore" + "() end.");
                Debug.Flush();
                return (int)Error.WriteSettings;
            }

            Debug.Unindent();
            DateTime _stop = DateTime.Now;
            Debug.Write(_stop.ToLongTimeString());
            Debug.WriteLine(" " + "Studio::Data::Driver::File::Modbus::AModbusFile::FileHeaderDescriptionStore" + "() end.");
            Debug.Flush();
            return (int)Error.Ok;
        }

        /// <summary>
        /// Reads the user comment stored in the open handle into m_strUserHeader. The open state is
        /// only asserted in debug builds, and this method does not call Open. Once the bridge
        /// library is initialized, the method returns Ok; an exception from the library call is
        /// only traced.
        /// </summary>
        protected override unsafe int FileHeaderDescriptionLoad()
        {
            DateTime start = DateTime.Now;
            Debug.Write(start.ToLongTimeString());
            Debug.WriteLine(" Studio::Data::Driver::File::Modbus::AModbusFile::FileHeaderDescriptionLoad()...");
            Debug.Indent();

            if (DriverManager.GetInstance().ModbusBridgeInitialized == false)
            {
                Debug.WriteLine("Studio::Data::Driver::File::Modbus::AModbusFile::FileHeaderDescriptionLoad(): " + "ModbusBridge library is not initialized.");

                Debug.Unindent();
                DateTime stop = DateTime.Now;
                Debug.Write(stop.ToLongTimeString());
                Debug.WriteLine(" " + "Studio::Data::Driver::File::Modbus::AModbusFile::FileHeaderDescriptionLoad" + "() end.");
                Debug.Flush();
                return (int)Error.LibraryNotInitialized;
            }

            Debug.Assert(IsOpened());

            try
            {
                sbyte* pComment = null;

                try
                {
                    pComment = AModbusDll.ModbusSettingsGetUserComment(FileId);
                }
                catch (Exception exc)
                {
                    Debug.WriteLine("Studio::Data::Driver::File::Modbus::AModbusFile::FileHeaderDescriptionLoad(): " + exc.Message);
                }

                // The string(sbyte*) constructor copies the unmanaged comment up to its zero
                // terminator, so m_strUserHeader holds a managed copy rather than a reference to
                // the library's buffer.
                m_strUserHeader = new string(pComment);
            }
            finally
            {
            }

            Debug.Unindent();
            DateTime stop2 = DateTime.Now;
            Debug.Write(stop2.ToLongTimeString());
            Debug.WriteLine(" " + "Studio::Data::Driver::File::Modbus::AModbusFile::FileHeaderDescriptionLoad" + "() end.");
            Debug.Flush();
            return (int)Error.Ok;
        }

        /// <summary>
        /// Only the communication code -14 is logged, and with fixed English text. Every other code
        /// is ignored here, unlike LogToModbusLog, which logs each code.
        /// </summary>
        private void LogRetCodeFromModbusBridge(int iRetCode)
        {
            if (iRetCode == -14) //MODBUS_ERR_COMMUNICATION
                AModbusLog.LogError("A communication error occured");
        }

        /// <summary>
        /// Stores the value in the base class's m_iProgress field.
        /// </summary>
        private void SetProgress(int value)
        {
            m_iProgress = value;
        }

        /// <summary>
        /// Walks the setting tree depth first and sets ForceExchange on each Modbus setting. Groups
        /// are tested before settings, so a group is always descended into and never handled as a
        /// setting. Elements of any other type are traced and skipped.
        /// </summary>
        private void EnumSettings_AndSetupForceExchange(ASettingElement[] elements,
            [MarshalAs(UnmanagedType.U1)] bool force)
        {
            for (int i = 0; i < elements.Length; i++)
            {
                ASettingElement element = elements[i];

                AModbusSettingsGroup group = element as AModbusSettingsGroup;
                if (group != null)
                {
                    ASettingElement[] groupSettings = GetGroupSettings(group);
                    EnumSettings_AndSetupForceExchange(groupSettings, force);
                    continue;
                }

                AModbusSetting setting = element as AModbusSetting;
                if (null == setting)
                {
                    Debug.WriteLine("Studio::Data::Driver::File::Modbus::AModbusFile::EnumSettings_AndSetupForceExchange(): " + "Element '" + element.Name + "' is not a Modbus type.");
                    continue;
                }
                setting.ForceExchange = force;
            }
        }

        /// <summary>
        /// Takes a snapshot of each Modbus setting's current Value as OriginalValue, walking groups
        /// recursively. EnumSettings_AndSetupModify later compares against this snapshot, so this
        /// walk has to run before the values are extracted.
        /// </summary>
        private void EnumSettings_AndSaveOriginalValues(ASettingElement[] elements)
        {
            for (int i = 0; i < elements.Length; i++)
            {
                ASettingElement element = elements[i];

                AModbusSettingsGroup group = element as AModbusSettingsGroup;
                if (group != null)
                {
                    ASettingElement[] groupSettings = GetGroupSettings(group);
                    EnumSettings_AndSaveOriginalValues(groupSettings);
                    continue;
                }

                AModbusSetting setting = element as AModbusSetting;
                if (null == setting)
                {
                    Debug.WriteLine("Studio::Data::Driver::File::Modbus::AModbusFile::EnumSettings_AndSaveOriginalValues(): " + "Element '" + element.Name + "' is not a Modbus type.");
                    continue;
                }
                setting.OriginalValue = setting.Value;
            }
        }

        /// <summary>
        /// Marks the settings that changed since EnumSettings_AndSaveOriginalValues took its
        /// snapshot, walking groups recursively like the other helpers.
        /// </summary>
        private void EnumSettings_AndSetupModify(ASettingElement[] elements)
        {
            AModbusSetting setting;
            for (int i = 0; i < elements.Length; i++)
            {
                ASettingElement element = elements[i];

                AModbusSettingsGroup group = element as AModbusSettingsGroup;
                if (group != null)
                {
                    ASettingElement[] groupSettings = GetGroupSettings(group);
                    EnumSettings_AndSetupModify(groupSettings);
                    continue;
                }

                setting = element as AModbusSetting;
                if (null == setting)
                {
                    Debug.WriteLine("Studio::Data::Driver::File::Modbus::AModbusFile::EnumSettings_AndSetupModify(): " + "Element '" + element.Name + "' is not a Modbus type.");
                    continue;
                }

                // StepSize is captured before GetActualValueAfterExtract runs, so a step size
                // changed by that call can be detected below.
                string preStepSize = setting.StepSize;
                setting.GetActualValueAfterExtract();
                // A setting counts as changed when its Value differs from the snapshot, or when it
                // is COMPOUND and its step size moved. For example, a non-compound setting with
                // OriginalValue "5" and Value "7" is flagged and keeps "7". A compound setting
                // whose step size went from "1" to "2" is flagged with Value set to "2", even if
                // its Value did not change.
                if (!setting.OriginalValue.Equals(setting.Value) ||
                    (setting.Type == ISetting.tagDataType.COMPOUND && !preStepSize.Equals(setting.StepSize)))
                {
                    string value;
                    if (setting.Type == ISetting.tagDataType.COMPOUND)
                        value = setting.StepSize;
                    else
                        value = setting.Value;

                    // For compound settings the step size becomes the value. Each changed setting
                    // is flagged and then pushed to its library object through
                    // UpdateLibraryObject.
                    setting.Value = value;
                    setting.IsModified = true;
                    setting.UpdateLibraryObject();
                }
            }
        }

        /// <summary>
        /// Copies the group's Count children by index into a new array, in the same order, so the
        /// recursive helpers can walk groups the same way they walk the top-level array.
        /// </summary>
        private ASettingElement[] GetGroupSettings(AModbusSettingsGroup group)
        {
            ASettingElement[] childrenSettings = new ASettingElement[group.Count];
            for (int i = 0; i < group.Count; i++)
            {
                childrenSettings[i] = group.GetChild(i) as ASettingElement;
            }
            return (childrenSettings);
        }
        #endregion
    }
}
