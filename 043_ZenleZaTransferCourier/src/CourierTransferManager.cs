/*
 * Drives transfers to and from Courier-family protection devices: events, settings files, single
 * setting cells, MCL/CID configuration files, PSL logic and disturbance records, each saved to or
 * read from local files. Init must run first; it wires up native bridges, authentication
 * callbacks, the connection proxy, the device-properties reader and the command controller, and
 * every later operation depends on those instance fields. A typical session is OpenConnection,
 * then TestConnection to identify the device as TransferCourierDeviceData, then the transfer
 * calls, then EndConnection. Transfer objects report progress through the shared
 * TransferProgressChanged handler, and output paths are first reserved by CreateUniqueFileName so
 * existing files are never overwritten.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.IO;
using System.Text;
using System.Xml;
using System.Text.RegularExpressions;
using System.ComponentModel;
using ZenleZa.TransferCourier.DriverDerivedClasses;
using Studio.Data.Driver;
using Studio.Data.Driver.File;
using Studio.Data.Driver.Command.Courier;
using Studio.Data.Facade;
using Studio.Data.Facade.Connection;
using Studio.Data.Driver.Courier;
using Studio.Data.Driver.Iec61850;
using DriverManager = Studio.Data.Driver.Courier.DriverManager;
using Studio.Data.Library;
using Studio.Data.Library.Device.Command;
using Studio.Data.Library.Device.Connection;
using Studio.Data.Security;
using Studio.Data.Model;
using Studio.Data.Model.Configuration;
using ZenleZa.Transfer.Common;
using ZenleZa.Transfer.Common.Interface;

namespace ZenleZa.TransferCourier
{
    public partial class CourierTransferManager : AbstractTransferManager
    {

        /// <summary>
        /// Family name returned by GetSupportedDeviceFamily; it is a public mutable static, so any
        /// assignment changes the answer for every instance.
        /// </summary>
        public static string SUPPORTED_DEV_FAMILY = "Courier";

        /// <summary>
        /// Runs once per type load, before any instance exists, and fills the static proxiesList
        /// with one serial and one Ethernet proxy factory; Init later picks the factory for the
        /// given DataConnection via GetMatchingProxyFactory.
        /// </summary>
        static CourierTransferManager()
        {
        proxiesList = new List<AbstractConnectionProxyFactory>();
            proxiesList.Add(new CourierSerialConnectionProxyFactory());
            proxiesList.Add(new CourierEthernetConnectionProxyFactory());
        }

        /// <summary>
        /// Static cache of relay types shared by all instances; PreloadDataModels fills it, and
        /// FindDataModel and IsSupportedType read it when picking a data model for settings
        /// transfers.
        /// </summary>
        private static ATransferCourierRelayTypeCollection datamodelsTypes;
        /// <summary>
        /// Set only at the very end of a successful Init, so a failed Init leaves it false and the
        /// next Init call repeats every setup step.
        /// </summary>
        private bool isInitialized;

        /// <summary>
        /// Guards Dispose so the SAR bridge is shut down only once.
        /// </summary>
        private bool disposed;

        /// <summary>
        /// Reset to zero by OpenConnection and incremented by the edition 1 password callback when
        /// it sees an unsupported authentication mode; any non-zero value makes that callback
        /// refuse later password requests on the same connection.
        /// </summary>
        private int loginErrorCounter;

        public CourierTransferManager()
            : base()
        {

        }

        /// <summary>
        /// Extracts the newest eventNum events. eventNum is checked before the device is queried,
        /// and it is clamped to the reported count when the count is known. Example: a request for
        /// 50 with 30 events available logs a warning and extracts 30. A count of -1 means unknown,
        /// and the request is then passed on unchanged.
        /// </summary>
        public override bool ExtractEvents(TransferDeviceData device, string filePath, int eventNum)
        {
            if (eventNum <= 0)
            {
                Logger.Error("'--latest' parameter must be positive.", true, false);
                return false;
            }

            DateTime firstEventDate = DateTime.Now;
            DateTime lastEventDate = DateTime.Now;
            int eventsCount = 0;
            // The border dates it returns are not used here; only the count matters for this
            // overload.
            if (!ReadEventRange(ref eventsCount, ref firstEventDate, ref lastEventDate))
                return false;

            if (eventsCount >= 0 && eventNum > eventsCount)
            {
                Logger.Warning(string.Format("Only {0} events available.", eventsCount), true, false);
                eventNum = eventsCount;
            }

            // Both dates are placeholders here; with a non-zero eventNum the private overload
            // selects by count.
            return ExtractEvents(filePath, eventNum, DateTime.Now, DateTime.Now);
        }

        /// <summary>
        /// Extracts events whose timestamps fall between the two dates. Reversed dates are swapped
        /// with a warning, and equal dates are widened by 999 ms so a single-second range can still
        /// match. Example: from 10:00:00 to 10:00:00 becomes 10:00:00 to 10:00:00.999.
        /// </summary>
        public override bool ExtractEvents(TransferDeviceData device, string filePath, DateTime dateFrom, DateTime dateTo)
        {
            if (SortDate(ref dateFrom, ref dateTo))
                Logger.Warning("Order of dates corrected.", true, false);

            if (dateFrom == dateTo)
                dateTo = dateTo.AddMilliseconds(999d);

            DateTime firstEventDate = DateTime.Now;
            DateTime lastEventDate = DateTime.Now;
            int eventsCount = 0;
            if (!ReadEventRange(ref eventsCount, ref firstEventDate, ref lastEventDate))
                return false;

            // The request is rejected only when both ends lie on the same side of the device's
            // event span, either both before the first event or both after the last. A request
            // that overlaps the span in any way goes ahead. Returning true here means "nothing to
            // do", not failure, and no output file is created.
            if ((dateFrom.CompareTo(firstEventDate) < 0 && dateTo.CompareTo(firstEventDate) < 0) ||
                (dateFrom.CompareTo(lastEventDate) > 0 && dateTo.CompareTo(lastEventDate) > 0))
            {
                Logger.Info("No events found in the specified date range.", true, false);
                Logger.Info(string.Format("Choose events from {0} to {1}", firstEventDate, lastEventDate), true, false);
                return true;
            }

            return ExtractEvents(filePath, 0, dateFrom, dateTo);
        }

        /// <summary>
        /// Asks the device for its event count and its first and last timestamps through a fresh
        /// ACourierEventFile, parses both timestamps, and puts them in ascending order. Returns
        /// true only when the native return code is 0, or is -34, which is mapped to 0. Any
        /// exception, including a timestamp that fails to parse, is logged and gives false.
        /// </summary>
        private bool ReadEventRange(ref int eventNum, ref DateTime dateFrom, ref DateTime dateTo)
        {
            ACourierEventFile eventFile = new ACourierEventFile();
            int ret;
            try
            {
                string firstTimestamp = string.Empty;
                string lastTimestamp = string.Empty;
                ret = eventFile.ReadEventsCountAndBorderTimestamps(ref eventNum, ref firstTimestamp, ref lastTimestamp);
                dateFrom = ParseDateEventDate(firstTimestamp);
                dateTo = ParseDateEventDate(lastTimestamp);
                SortDate(ref dateFrom, ref dateTo);
                // -34 is treated as success, with the count set to -1 (unknown). ExtractEvents(int)
                // then keeps the requested number.
                if (ret == -34)
                {
                    eventNum = -1;
                    ret = 0;
                }
            }
            catch (Exception x)
            {
                Logger.Error(x.Message, true, false);
                return false;
            }

            return ret == 0;
        }

        /// <summary>
        /// Converts a device timestamp into a DateTime. The last occurrence of " st" is removed and
        /// every comma becomes a dot, so a fractional-second part like ",123" reads as ".123".
        /// DateTime.Parse then uses the current culture, so an unparseable string throws to the
        /// caller.
        /// </summary>
        private DateTime ParseDateEventDate(string inputDate)
        {
            string suffix = " st";
            if (inputDate.Contains(suffix))
                inputDate = inputDate.Remove(inputDate.LastIndexOf(suffix), suffix.Length);

            inputDate = inputDate.Replace(',', '.');
            return DateTime.Parse(inputDate);
        }

        /// <summary>
        /// Shared worker for both public ExtractEvents overloads. It reserves a unique output file,
        /// downloads either the newest eventNum events or the events in the from/to range, and
        /// disposes the event file in every case.
        /// </summary>
        private bool ExtractEvents(string filePath, int eventNum, DateTime from, DateTime to)
        {
            bool isExtracted = false;
            ACourierEventFile eventFile = new ACourierEventFile();
            try
            {
                // Reserves the target first; if the name is taken, filePath is changed to the
                // numbered variant, and FileName/FilePath are set from that final path.
                CreateUniqueFileName(ref filePath);
                eventFile.FileName = Path.GetFileName(filePath);
                eventFile.FilePath = Path.GetDirectoryName(filePath);
                Logger.Info(string.Format("Extracting events to '{0}' file...", eventFile.FileName), true, false);

                // The handler is attached only for the duration of the download, so the progress
                // of this transfer alone reaches OnTransferProgressChanged.
                eventFile.ProgressChanged += new EventHandler<AProgressMonitorEventArgs>(TransferProgressChanged);
                int ret = eventFile.DownloadEvents(eventNum, true, from, to);
                eventFile.ProgressChanged -= new EventHandler<AProgressMonitorEventArgs>(TransferProgressChanged);

                // -120 deletes the empty reserved file but still counts as success, so the caller
                // sees true with only a warning.
                if (ret == -120)
                {
                    Logger.Warning("There are no events to be extracted.", true, false);
                    File.Delete(filePath);
                }

                // Only -111 and -2 count as failure. Every other code, including -120 and codes
                // not listed here, is reported as extracted.
                isExtracted = ret != -111 && ret != -2;
            }
            catch (Exception x)
            {
                Logger.Error(x.Message, true, false);
                isExtracted = false;
            }
            finally
            {
                if (eventFile != null)
                {
                    eventFile.Dispose();
                    eventFile = null;
                }
            }

            return isExtracted;
        }

        /// <summary>
        /// Puts the two dates in ascending order in place. It returns true only when a swap
        /// happened, which lets the public overload warn the user. Equal dates are left alone and
        /// give false.
        /// </summary>
        private bool SortDate(ref DateTime dateFrom, ref DateTime dateTo)
        {
            if (dateTo.CompareTo(dateFrom) < 0)
            {
                DateTime temp = dateTo;
                dateTo = dateFrom;
                dateFrom = temp;
                return true;
            }

            return false;
        }

        /// <summary>
        /// Runs the base initialisation on every call, then the Courier-specific setup only until
        /// one run fully succeeds. The order is fixed: authentication callbacks, then the
        /// data-model bridges (SAR, DNP), the relay-type cache and the PSL bridge, which run only
        /// when pathToDM is given, then the IEC 61850 data-model path, the native callbacks, and
        /// finally the connection proxy with the objects built on it. Any failing step returns
        /// false before isInitialized is set.
        /// </summary>
        public override bool Init(string pathToDM, string pathToLogs, string devName, DataConnection connData, string username, string password)
        {
            bool resInit = base.Init(pathToDM, pathToLogs, devName, connData, username, password);
            if (!resInit)
                return resInit;


            if (!isInitialized)
            {
                // Init CS handling
                if (!InitCSHandling())
                {
                    Logger.Error("InitCSHandling failed.",true,false);
                    return false;
                }
                   
                // Init SAR Driver
                if (pathToDM != null)
                {
                    if (!InitSARBridge(pathToDM))
                    {
                        Logger.Error("InitSARBridge failed.",true,false);
                        return false;
                    }


                    if (!InitDNPBridge(pathToDM))
                    {
                        Logger.Error("InitDNPBridge failed.",true,false);
                        return false;
                    }


                    // Preload data models
                    if (!PreloadDataModels())
                    {
                        Logger.Error("Data models not loaded.", true, false);
                        return false;
                    }


                    // PSL Bridge
                    
                    if (!InitPSLBridge())
                    {
                        Logger.Error("InitPSLBridge failed.", true, false);
                        return false;
                    }
                        
                   
                }


                	
				

                if (AIec61850Dll.SetDataModelsPath() != 0)
                {
                    Logger.Debug("CID / MCL file wrappers not initialized.",false,false);
                    return false;
                }


                // InitCallbacks
                var ret = ACourierFileDll.InitCallbacks();
                if (ret != 0)
                {
                    Logger.Debug("ACourierFileDll::InitCallbacks() failed: " + ret,false,false);
                    return false;
                }


                // Connection to device
                this.connProxy = this.GetMatchingProxyFactory(connData);                
                if (this.connProxy == null)
                    return false;


                // Device properties object
                this.deviceProps = new ATransferCourierDeviceProperties(this.connProxy);


                // Command controller
                this.cmdControl = new ATransferCourierCommandControl(this.connProxy);

                // Set only after all steps have succeeded; see the field comment for the retry
                // behaviour.
                isInitialized = true;
            }
            



            return true;
        }

        /// <summary>
        /// Opens a connection, confirms the device answers and can be identified, sends the log-off
        /// command, and always closes the connection it opened. Returns true only when the log-off
        /// command reports ErrorCode.NoError; a failed open or test gives false without sending
        /// anything.
        /// </summary>
        public override bool LogOff()
        {
            bool isLoggedOff = false;

            if (this.OpenConnection())
            {
                var testConn = this.TestConnection();
                if (testConn.Item1)
                    isLoggedOff = (this.cmdControl.LogOffDevice() == ErrorCode.NoError);
                this.EndConnection();
            }
        
            
            return isLoggedOff;
        }

        public override bool OpenConnection()
        {
            // The counter is reset here so that an authentication failure on an earlier connection
            // does not block password prompts on this one.
            loginErrorCounter = 0;
            return this.OpenProxyConnection(this.connProxy);
            
        }

        /// <summary>
        /// Passes only if the proxy test succeeds and the device properties load. On success it
        /// returns the freshly built device description, which the transfer methods expect as a
        /// TransferCourierDeviceData.
        /// </summary>
        public override (bool,TransferDeviceData) TestConnection()
        {
            if (!this.TestProxyConnection(this.connProxy)) return (false,null);

            return this.LoadDeviceData();
        }

        /// <summary>
        /// Downloads the device's full settings into a new file. The data model is chosen from the
        /// device type, model and language, and an exception is thrown if none matches. The header
        /// gets a "Model: ..." line prepended before the file is written and then filled by a fast
        /// download. The companion .dscp file is removed afterwards in every case, and the settings
        /// file is removed if any step failed, so on false no partial file is left behind.
        /// </summary>
        public override bool DownloadSettings(TransferDeviceData device, string pathToFile, string lang)
        {
            string datamodelName = FindDataModel(device,lang);

            TransferCourierDeviceData courierDevice = device as TransferCourierDeviceData;
            if (courierDevice == null) throw new Exception("Wrong device. Courier device expected.");

            CreateUniqueFileName(ref pathToFile);
            string filename = Path.GetFileName(pathToFile);
            string filepath = Path.GetDirectoryName(pathToFile);
            // Companion file next to the output, with the same base name and a .dscp extension.
            // Example: "relay.2.set" gives "relay.2.dscp".
            string filePathDscp = Path.Combine(filepath, string.Format(string.Format("{0}.{1}", Path.GetFileNameWithoutExtension(filename), "dscp"), new object[0]));
            int ret = -1;

            using (var settingFile = new ATransferCourierFile())
            {
                settingFile.FileName = filename;
                settingFile.FilePath = filepath;

                settingFile.Type = courierDevice.Type;
                settingFile.Model = courierDevice.Model;
                settingFile.Language = lang;
                settingFile.DataModel = datamodelName;
                settingFile.Issue = courierDevice.ModelIssue;

                ret = settingFile.Create();



                if (ret == ErrorCode.NoError)
                {
                    // Prepends the device model as the first header line, separated by the
                    // platform newline, to whatever description Create produced.
                    settingFile.UserHeaderDescription = string.Format("Model: {0}{1}{2}", device.Model, Environment.NewLine, settingFile.UserHeaderDescription);
                    ret = settingFile.Write();
                    if (ret == ErrorCode.NoError)
                    {
                        settingFile.ProgressChanged += new EventHandler<AProgressMonitorEventArgs>(TransferProgressChanged);
                        ret = settingFile.DownloadFast();
                        settingFile.ProgressChanged -= new EventHandler<AProgressMonitorEventArgs>(TransferProgressChanged);
                        if (ret != ErrorCode.NoError)
                        {
                            var error = settingFile.GetLastError();
                            if (error.Length > 0)
                                Logger.Error(error, true,false);
                        }
                    }
                }
            }

            if (File.Exists(filePathDscp)) //Remove .dscp file
                File.Delete(filePathDscp);

            // Remove file if it is not completely downloaded
            if (ret != ErrorCode.NoError && File.Exists(pathToFile))
                File.Delete(pathToFile);

            return ret == ErrorCode.NoError;
        }

        /// <summary>
        /// Reserves a file path that does not yet exist by appending a counter before the
        /// extension, then creates the file empty so later writers find it present. Example: if
        /// "out.csv" and "out.1.csv" exist, path becomes "out.2.csv". The counter suffix is always
        /// added to the original base name, never stacked. A path without an extension throws
        /// immediately, and a warning is logged only when renaming took place.
        /// </summary>
        public static void CreateUniqueFileName(ref string path)
        {
            if (!Path.HasExtension(path))
                throw new Exception("File path is expected.");

                
            string directory = Path.GetDirectoryName(path);
            string fileName = Path.GetFileNameWithoutExtension(path);
            string extension = Path.GetExtension(path);

            bool created = false;

            int i = 1;
            for (; i < int.MaxValue; i++)
            {
                if (!File.Exists(path))
                {
                    // i is 1 only when the original path was free, so any larger value means a
                    // numbered name was chosen.
                    if( i != 1 )
                        created = true;
                    break;
                }
                else
                {
                    path = Path.Combine(directory, fileName + "." + i + extension);
                }
            }

            if (i == int.MaxValue - 1)
                throw new Exception("Unique file name not generated.");
            // Creating and closing the empty file at once claims the name; the caller's later
            // writes replace its content.
            File.Create(path).Dispose();

            if (created)
            {
                Logger.Warning(string.Format("File already exists, new file created: {0}.", Path.GetFileName(path)),true,false);
            }
        }

        /// <summary>
        /// Reads the listed setting cells from the device and writes them to a CSV file. A total
        /// extraction failure deletes the reserved file, logs the driver error and throws. Cells
        /// the device did not return are listed by hex address; that is only a warning when
        /// ignoreNotExistingCells is set and more than one cell was requested, otherwise the file
        /// is deleted and false is returned. With a single requested cell, a missing cell always
        /// fails.
        /// </summary>
        public override bool ExtractCells(TransferDeviceData device, List<ACourierSettingCell> cells, string pathToCsvFile, string lang, bool ignoreNotExistingCells)
        {
            List<ASettingCell> settingsCellCollection = new List<ASettingCell>();
            using (ATransferCourierFile file = new ATransferCourierFile())
            {
                // The transfer object is named after devName plus a local timestamp with no
                // directory; the actual output goes to pathToCsvFile, which is written separately
                // below.
                string filename = string.Format("{0}.{1}", devName, DateTime.Now.ToString("yyyy-M-dd HH-mm-ss"));
                file.FileName = filename;
                file.FilePath = "";
                file.Language = lang;

                // Create location to download file
                CreateUniqueFileName(ref pathToCsvFile);


                file.ProgressChanged += new EventHandler<AProgressMonitorEventArgs>(TransferProgressChanged);
                settingsCellCollection = file.ExtractSettingCells(cells.ConvertAll(x => (ASettingCell)x), ignoreNotExistingCells);
                file.ProgressChanged -= new EventHandler<AProgressMonitorEventArgs>(TransferProgressChanged);


                if (settingsCellCollection == null)
                {
                    // Remove file if it is not completely downloaded
                    if (File.Exists(pathToCsvFile))
                        File.Delete(pathToCsvFile);
                    var error = file.GetLastError();
                    if (!string.IsNullOrEmpty(error))
                        Logger.Error(error, true, false);

                    throw new Exception("Cell settings extraction failed.");
                }

                StringBuilder sb = new StringBuilder();
                foreach (ACourierSettingCell setting in cells)
                {
                    // Cells are matched by address, so a cell counts as missing only when no
                    // returned cell has the same address.
                    if (settingsCellCollection.Find(x => x.Address.Equals(setting.Address)) == null)
                    {
                        if (sb.Length > 0)
                            sb.Append(", ");
                        sb.Append(setting.AddressAsHexString());

                    }
                }
                if (sb.Length > 0)
                {
                    var error = string.Format("Extraction of some cells failed: {0}.", sb.ToString());
                    if (ignoreNotExistingCells && cells.Count > 1)
                    {
                        Logger.Warning(error, true,false);
                    }
                    else
                    {
                        // Delete file
                        if (File.Exists(pathToCsvFile))
                            File.Delete(pathToCsvFile);
                        Logger.Error(error, true,false);
                        return false;
                    }
                }
            }


            // save data to csv file
            StringBuilder csbuilder = new StringBuilder();
            // Each row is "[address],name,value" with the address from AddressAsHexString. Names
            // and values are written as they are, without quoting.
            foreach (ASettingCell cell in settingsCellCollection)
            {
                csbuilder.Append(string.Format("[{0}],{1},{2}\n", cell.AddressAsHexString(), cell.Name, cell.Value));
            }
            using (StreamWriter sw = new StreamWriter(pathToCsvFile, false, Encoding.UTF8))
            {
                // Lines end with a bare "\n" on every platform. The rows already end in "\n" and
                // WriteLine adds one more, so the file ends with an empty line.
                sw.NewLine = "\n";
                sw.WriteLine("Cell,Name,Value");
                sw.WriteLine(csbuilder.ToString());
                sw.Flush();
                sw.Close();
            }

            return true;
        }


        [Obsolete("This function is deprecated, we do not use Data Model, all definitions are read from the device")]
        private List<ASettingCellEx> ReadSettingsDefinition(TransferCourierDeviceData courierDevice, string datamodelName, string lang)
        {
            // Read settings from device
            List<ASettingCellEx> settingsDefs = new List<ASettingCellEx>();

            // Create temporary file
            string filepath = Path.GetTempPath();
            string filename = Guid.NewGuid().ToString() + ".tmp";
            string tempFilePath = Path.Combine(filepath, filename);
            string filePathDscp = Path.Combine(filepath, string.Format(string.Format("{0}.{1}", Path.GetFileNameWithoutExtension(filename), "dscp"), new object[0]));
            int ret = -1;
            using (ATransferCourierFile settingFile = new ATransferCourierFile())
            {
                settingFile.FileName = filename;
                settingFile.FilePath = filepath;

                settingFile.Type = courierDevice.Type;
                settingFile.Model = courierDevice.Model;
                settingFile.Language = lang;
                settingFile.DataModel = datamodelName;
                settingFile.Issue = courierDevice.ModelIssue;

                ret = settingFile.Create();



                if (ret == ErrorCode.NoError)
                {
                    settingFile.UserHeaderDescription = string.Format("Model: {0}{1}{2}", courierDevice.Model, Environment.NewLine, settingFile.UserHeaderDescription);
                    ret = settingFile.Write();
                    if (ret == ErrorCode.NoError)
                    {
                        ISettingsCollection rootColl = settingFile.SettingsCollection;
                        // Turns one leaf setting into an ASettingCellEx keyed by column and row;
                        // groups and elements that are not ACourierSetting are skipped.
                        Action<ISettingElement> ProcessElement = (el) =>
                        {
                            ACourierSetting setting = el as ACourierSetting;
                            if (setting != null && !setting.IsGroup)
                            {
                                ASettingCellEx settingCell = new ASettingCellEx(setting.Column, setting.Row);
                                settingCell.Name = setting.Name;
                                settingCell.Value = setting.Value;
                                settingCell.MaxValue = setting.MaxValue;
                                settingCell.MinValue = setting.MinValue;
                                settingCell.Enabled = setting.Enabled;
                                settingCell.Unit = setting.Unit;
                                settingCell.Type = setting.Type;
                                settingCell.StepSize = setting.StepSize;
                                settingCell.IndexStrings = setting.IndexStrings.ToArray();

                                settingsDefs.Add(settingCell);

                            }
                        };
                        // Declared first as null so the lambda can call itself for nested groups;
                        // the recursion depth follows the nesting depth of the settings tree.
                        Action<ASettingsGroup> ProcessGroup = null;
                        ProcessGroup = (group) =>
                        {
                            for (int i = 0; i < group.Count; ++i)
                            {
                                ISettingElement setting = group.GetChild(i);
                                if (setting == null) continue;
                                ASettingsGroup subgroup = setting as ASettingsGroup;
                                if (subgroup != null)
                                    ProcessGroup(subgroup);
                                else
                                    ProcessElement(setting);
                            }
                        };
                        for (int i = 0; i < rootColl.Count; ++i)
                        {
                            ISettingElement element = rootColl.GetChild(i);
                            ASettingsGroup group = element as ASettingsGroup;
                            if (group != null)
                                ProcessGroup(group);
                            else
                                ProcessElement(element);
                        }
                                
                    }
                }

                if (File.Exists(filePathDscp)) //Remove .dscp file
                    File.Delete(filePathDscp);

                // Remove file if it is not completely downloaded
                if (ret != ErrorCode.NoError && File.Exists(tempFilePath))
                    File.Delete(tempFilePath);
            }
            if( ret != ErrorCode.NoError )
                return null;


            return settingsDefs;
        }

        /// <summary>
        /// Pairs a value with its position in a sequence; the edition 2 login handler uses it to
        /// find the index of the matching username.
        /// </summary>
        private class IndexedItem<TIndex, TValue>
        {
            public TIndex Index { get; set; }
            public TValue Value { get; set; }

            public IndexedItem(TIndex index, TValue value)
            {
                this.Index = index;
                this.Value = value;
            }
        }

        /// <summary>
        /// Writes individual setting cells to the device in three phases. It loads the
        /// control-input command addresses, which are handed on to the send call. It reads the
        /// current definition and limits of each requested cell. Then it copies each requested
        /// value into its definition, validates it, and sends the validated list. Failures before
        /// sending return false or throw, so nothing is written unless every found cell passes
        /// validation.
        /// </summary>
        public override bool SendCells(TransferDeviceData device, List<ACourierSettingCell> cells, string lang, bool ignoreNotExistingCells)
        {
            bool isSettingSent = true;
            TransferCourierDeviceData courierDevice = device as TransferCourierDeviceData;
            if (courierDevice == null) throw new Exception("Wrong device. Courier device expected.");

            List<int> controlInputAddresses = new List<int>();
            Logger.Info("Loading control inputs data...",true,false);
            if (this.cmdControl.LoadControlInputsCommands())
            {
                if (this.cmdControl.ControlInputsCommands != null)
                {
                    foreach (ICommand command in this.cmdControl.ControlInputsCommands)
                    {
                        ACourierDeviceControlInputCommand controlInputCommand = command as ACourierDeviceControlInputCommand;
                        if (controlInputCommand != null)
                        {
                            controlInputAddresses.Add(controlInputCommand.CellAddress);
                        }
                    }
                }
            }
            else
            {
                // If the control-input commands cannot be loaded, the whole send is abandoned
                // before the device is read.
                return false;
            }



            // Find cell limits
            List<ASettingCellEx> fullSettings = null;


            using (ATransferCourierFile file = new ATransferCourierFile())
            {
                string filename = string.Format("{0}.{1}", devName, DateTime.Now.ToString("yyyy-M-dd HH-mm-ss"));
                file.FileName = filename;
                file.FilePath = "";
                file.Type = courierDevice.Type;
                file.Model = courierDevice.Model;
                file.Language = lang;
                file.DataModel = "";
                file.Issue = courierDevice.ModelIssue;

                file.ProgressChanged += new EventHandler<AProgressMonitorEventArgs>(TransferProgressChanged);
                var srcSettings = new List<ASettingCell>(cells);
                // Returns one definition per cell found, each carrying a CheckLimitations flag;
                // null means the whole read failed.
                fullSettings = file.ExtractSettingCellsWithLimits(srcSettings, ignoreNotExistingCells);
                file.ProgressChanged -= new EventHandler<AProgressMonitorEventArgs>(TransferProgressChanged);


                if (fullSettings == null)
                {
                    var error = file.GetLastError();
                    if (!string.IsNullOrEmpty(error))
                        Logger.Error(error, true, false);

                    throw new Exception("Cell settings extraction failed.");
                }
            }



            // Check if all found

            StringBuilder sb = new StringBuilder();
            // Cells whose limits could not be checked are only reported, never rejected here; they
            // still go on to validation below.
            var cellsFailedCheck = fullSettings.FindAll(x => x.CheckLimitations.Equals(false));
            if (cellsFailedCheck != null)
            {
                for (int x = 0; x < cellsFailedCheck.Count; x++)
                {
                    for (int i = 0; i < cells.Count; ++i)
                    {
                        if (cells[i].Address.Equals(cellsFailedCheck[x].Address))
                        {
                            if (sb.Length > 0)
                                sb.Append(", ");
                            sb.Append(cells[i].AddressAsHexString());
                        }
                    }

                }

                if (sb.Length > 0)
                {
                    Logger.Warning(string.Format("Value ranges of the following cells cannot be checked: {0}.", sb.ToString()), true,false);
                    
                }
            }





            // Validation of settings to send
            List<ASettingCell> settingsCollection = new List<ASettingCell>();
            sb = new StringBuilder();
            // Missing cells are collected for one combined message, while a cell that fails
            // validation stops the whole method at once with false.
            foreach (ACourierSettingCell setting in cells)
            {
                ASettingCellEx foundSetting = fullSettings.Find(x => x.Address.Equals(setting.Address));
                if (foundSetting == null)
                {
                    if (sb.Length > 0)
                        sb.Append(", ");
                    sb.Append(setting.AddressAsHexString());

                    continue;
                }

                // Rewrite only Value
                ASettingCellEx settingCell = foundSetting;
                settingCell.Value = setting.Value;
                if (!CourierSettingValidator.Validate(ref settingCell))
                    return false;

                settingsCollection.Add(settingCell);
            }

            if (sb.Length > 0)
            {
                var error = string.Format("Some cells do not exist: {0}.", sb.ToString());
                // Same policy as ExtractCells: missing cells are tolerated only when the flag is
                // set and more than one cell was requested.
                if (ignoreNotExistingCells && cells.Count > 1)
                {
                    Logger.Warning(error, true,false);
                }
                else
                {
                    Logger.Error(error, true,false);
                    return false;
                }
            }

            using (ATransferCourierFile file = new ATransferCourierFile())
            {
                string filename = string.Format("{0}.{1}", devName, DateTime.Now.ToString("yyyy-M-dd HH-mm-ss"));
                file.FileName = filename;
                file.FilePath = "";
                file.Type = courierDevice.Type;
                file.Model = courierDevice.Model;
                file.Language = lang;
                file.DataModel = "";
                file.Issue = courierDevice.ModelIssue;

                file.ProgressChanged += new EventHandler<AProgressMonitorEventArgs>(TransferProgressChanged);
                // The control-input addresses go along with the validated cells. A failure with a
                // driver error text becomes an exception, and a failure without text becomes
                // false.
                isSettingSent = file.SendSettingCells(settingsCollection, ignoreNotExistingCells, controlInputAddresses);
                file.ProgressChanged -= new EventHandler<AProgressMonitorEventArgs>(TransferProgressChanged);

                var error = file.GetLastError();
                if (!isSettingSent && !string.IsNullOrEmpty(error))
                    throw new Exception(error);
            }


            return isSettingSent;
        }

#pragma warning disable CS0168 // the variable is declared but never used
        /// <summary>
        /// Uploads a complete settings file to the device after checking that the file was made for
        /// this device model. The data model is found from the device first, so an unknown type,
        /// model or language throws before the file is read. An unreadable file or a model mismatch
        /// throws; an upload error is logged and gives false.
        /// </summary>
        public override bool SendSettings(TransferDeviceData device, string pathToFile, bool ignoreProtocolBit, string lang)
        {
            Utils.CheckIfFileExists(pathToFile);

            string datamodelName = FindDataModel(device,lang);
            




            int ret = -1;


            TransferCourierDeviceData courierDevice = null;


            using (ATransferCourierFile sFile = new ATransferCourierFile())
            {
                sFile.FileName = Path.GetFileName(pathToFile);
                sFile.FilePath = Path.GetDirectoryName(pathToFile);
                sFile.DataModel = datamodelName;

                ret = sFile.Read();
                if (ret != ErrorCode.NoError)
				{
                    throw new Exception(string.Format("Unable to load '{0}' setting file.", pathToFile));
                }


                // Check if loaded setting file is for the device
                StringBuilder sb = new StringBuilder( device.Model.Trim());
                // With ignoreProtocolBit, the character at index 8 of the file's model is copied
                // into the device model, so only that position may differ. Example: models that
                // differ only in their ninth character then compare equal. Both model strings must
                // then be at least nine characters long.
                if (ignoreProtocolBit)
                {
                    sb[8] = sFile.Model[8];
                }
                if (!sFile.Model.Equals(sb.ToString()))
                    throw new Exception(string.Format("Model numbers of device ({0}) and setting file ({1}) are not compatible.", sb, sFile.Model));


                courierDevice = device as TransferCourierDeviceData;
                if (courierDevice == null) throw new Exception("Wrong device. Courier device expected.");


                ASettingElement[] viewSettings = new ASettingElement[0];
                bool readAllSettings = sFile.ExtractSettingsBlock(viewSettings) == ErrorCode.NoError;


                 
                // Upload settings

                sFile.ProgressChanged += new EventHandler<AProgressMonitorEventArgs>(TransferProgressChanged);
                ret = sFile.Upload();
                sFile.ProgressChanged -= new EventHandler<AProgressMonitorEventArgs>(TransferProgressChanged);


   

                if (ret != ErrorCode.NoError)
                {
                    string error = sFile.GetLastError();
                    if( error.Length > 0)
                        Logger.Error(error, true,false);
                }

                
            }




            return ret == ErrorCode.NoError;
        }
#pragma warning restore CS0168

        /// <summary>
        /// Identifies a configuration file by content, not by extension. A first line equal to
        /// "APP: Courier" after trimming means MCL. Otherwise the file is loaded as XML with no
        /// resolver, so no external resources are fetched, and a root element named "SCL" means
        /// CID. An empty file throws, a file that is not XML throws from Load, and well-formed XML
        /// with another root gives false.
        /// </summary>
        private bool DetectFileType(string pathToFile, ref FileType fileType)
        {
            using (StreamReader sr = new StreamReader(File.OpenRead(pathToFile)))
            {
                string line = sr.ReadLine();
                if (line == null)
                    throw new Exception(string.Format("Unable to load data from '{0}' file.", pathToFile));

                line = line.Trim();
                if (line.CompareTo("APP: Courier") == 0)
                {
                    fileType = FileType.MCL;
                    return true;
                }
            }
            XmlDocument doc = new XmlDocument();
            doc.XmlResolver = null;
            doc.Load(pathToFile);
            if (doc.DocumentElement.Name.CompareTo("SCL") == 0)
            {
                fileType = FileType.CID;
                return true;
            }

            return false;
        }

        /// <summary>
        /// Sends an MCL or CID file. The detected content type must equal the requested fileType,
        /// and the device must support IEC 61850 with a matching edition. tryCount is passed on to
        /// SendCid or SendMcl.
        /// </summary>
        public override bool SendFile(TransferDeviceData device, string pathToFile, FileType fileType, int tryCount)
        {
            Utils.CheckIfFileExists(pathToFile);

            TransferCourierDeviceData courierDevice = device as TransferCourierDeviceData;
            if (courierDevice == null) throw new Exception("Wrong device. Courier device expected.");

            FileType checkFileType = FileType.CID;
            if (!DetectFileType(pathToFile,ref checkFileType))
                throw new Exception("Unsupported file type.");

            // The message names the requested type, so a CID file sent as MCL reports "MCL file
            // expected.".
            if (fileType != checkFileType) throw new Exception(string.Format("{0} file expected.", fileType == FileType.MCL ? "MCL" : "CID"));

            TransferCourierDeviceData.CalvitecEdition calvitecEdition = courierDevice.CalvitecPx40Edition;
            if (fileType == FileType.CID)
            {
                // CID needs IEC 61850 and Edition 2. MCL needs IEC 61850 with NonCalvitec or Edition 1.
                // The same rules apply to ExtractFile and SwitchBanks.
                if (!courierDevice.IsIEC61850Supported || calvitecEdition != TransferCourierDeviceData.CalvitecEdition.Edition_2)
                    throw new Exception(string.Format("Device is not configured to support CID file.",new object[0]));

                return SendCid(tryCount, pathToFile);
            }
            else if (fileType == FileType.MCL)
            {
                if( !courierDevice.IsIEC61850Supported || ( calvitecEdition != TransferCourierDeviceData.CalvitecEdition.NonCalvitec && 
                            calvitecEdition != TransferCourierDeviceData.CalvitecEdition.Edition_1) )
                    throw new Exception(string.Format("Device is not configured to support MCL file.", new object[0]));
                return SendMcl( tryCount,pathToFile);
            }

            return false;
        }

        /// <summary>
        /// Saves the active or inactive bank's MCL or CID configuration to pathToFile, under the
        /// same edition rules as SendFile; a file type other than CID or MCL gives false.
        /// </summary>
        public override bool ExtractFile(TransferDeviceData device, string pathToFile, FileType fileType, bool activeBank)
        {
            TransferCourierDeviceData courierDevice = device as TransferCourierDeviceData;
            if (courierDevice == null) throw new Exception("Wrong device. Courier device expected.");

            TransferCourierDeviceData.CalvitecEdition calvitecEdition = courierDevice.CalvitecPx40Edition;

            if (fileType == FileType.CID)
            {
                if (!courierDevice.IsIEC61850Supported || calvitecEdition != TransferCourierDeviceData.CalvitecEdition.Edition_2)
                    throw new Exception(string.Format("Device is not configured to support CID file.",new object[0]));

                return ExtractCid(activeBank, pathToFile);
            }
            else if (fileType == FileType.MCL)
            {
                if (!courierDevice.IsIEC61850Supported || ( calvitecEdition != TransferCourierDeviceData.CalvitecEdition.NonCalvitec
                            && calvitecEdition != TransferCourierDeviceData.CalvitecEdition.Edition_1))
                    throw new Exception(string.Format("Device is not configured to support MCL file.", new object[0]));
                return ExtractMcl(activeBank, pathToFile);
            }

            return false;
        }

        /// <summary>
        /// Toggles the active configuration bank by switching a single device cell. Edition 2 uses
        /// the CID switch cell, while NonCalvitec and Edition 1 use the MCL switch cell. An edition
        /// of Other gives false, and a device without IEC 61850 throws.
        /// </summary>
        public override bool SwitchBanks(TransferDeviceData device)
        {
            TransferCourierDeviceData courierDevice = device as TransferCourierDeviceData;
            if (courierDevice == null) throw new Exception("Wrong device. Courier device expected.");

            TransferCourierDeviceData.CalvitecEdition calvitecEdition = courierDevice.CalvitecPx40Edition;

            if (!courierDevice.IsIEC61850Supported)
                throw new Exception("Banks switching is not possible.");


            if (calvitecEdition == TransferCourierDeviceData.CalvitecEdition.Edition_2)
            {
                ACourierBinaryCidFile cidFile = new ACourierBinaryCidFile();
                return cidFile.SwitchCell(ACourierBinaryCidFile.CidSwitchActiveBankCell) == ErrorCode.NoError;
            }
            else if (calvitecEdition == TransferCourierDeviceData.CalvitecEdition.NonCalvitec || calvitecEdition == TransferCourierDeviceData.CalvitecEdition.Edition_1)
            {
                ACourierBinaryMclFile mclFile = new ACourierBinaryMclFile();
                return mclFile.SwitchCell(ACourierBinaryMclFile.MclSwitchActiveBankCell) == ErrorCode.NoError;
            }


            return false;
        }

        /// <summary>
        /// Uploads a PSL file to one settings group. The group is 1-based and must lie within the
        /// count reported by the device, which must be at least 1. The PSL version is read from the
        /// file itself first. Exceptions during the upload are swallowed; the result depends only
        /// on the return code reached, which stays -1 if the upload never returned.
        /// </summary>
        public override bool SendPSL(TransferDeviceData device, string pathToFile, int group, int crcType)
        {



            Utils.CheckIfFileExists(pathToFile);




            if (!cmdControl.LoadGroups() || cmdControl.SettingsAndPSLGroupsCount < 1)
                return false;
            int groupsCount = cmdControl.SettingsAndPSLGroupsCount;
            if (group > groupsCount || group < 1)
            {
                Logger.Error(string.Format("Wrong group number. Valid range is: 1-{0}.", groupsCount), true, false);
                return false;
            }


            ACourierBinaryPslFile file = new ACourierBinaryPslFile();
            ACourierPSLFile psl = new ACourierPSLFile();
            pathToFile = Path.GetFullPath(pathToFile);
            psl.FileName = Path.GetFileName(pathToFile);
            psl.FilePath = Path.GetDirectoryName(pathToFile);
            if (psl.Read() < 0)
            {
                Logger.Error("Cannot read version from PSL file", true, false);
                return false;
            }
            file.Version = psl.Version;
            // The device numbers groups from zero, so group 1 maps to subdomain 0 and group 3 to
            // subdomain 2.
            file.Subdomain = group - 1;
            file.Reference = "";
            file.CrcType = crcType;
            file.FileName = Path.GetFileName(pathToFile);
            file.FilePath = Path.GetDirectoryName(pathToFile);


            int ret = -1;
            try
            {
                IConnectionParameters connParams = new ConnectionParameters();
                connData.CopyToConnectionParameters(connParams);


                // The connection parameters go into a static field on ACourierPSLFile, shared
                // process-wide, and the binary PSL transfer below runs with them. Each PSL
                // transfer overwrites them before use.
                ACourierPSLFile.mConnParameters = connParams;

                file.ProgressChanged += new EventHandler<AProgressMonitorEventArgs>(TransferProgressChanged);
                ret = file.UploadExt();
                file.ProgressChanged -= new EventHandler<AProgressMonitorEventArgs>(TransferProgressChanged);

                if (ret != ErrorCode.NoError)
                {
                    Logger.Error(PSLTransferErrors.GetErrorMessage(ret), true, false);
                }
            }
            catch (Exception)
            {
            }
            finally
            {
                if (file != null)
                {
                    file.Dispose();
                    file = null;
                }
            }

            return ret == ErrorCode.NoError;
        }

        /// <summary>
        /// Downloads one group's PSL logic into a new file. The group rules and the static
        /// connection-parameter handoff are the same as in SendPSL. The reserved file is deleted
        /// whenever the final code is not ErrorCode.NoError, including when an exception was
        /// swallowed.
        /// </summary>
        public override bool ExtractPSL(TransferDeviceData device, string pathToFile, int group, int crcType)
        {
            if (!cmdControl.LoadGroups() || cmdControl.SettingsAndPSLGroupsCount < 1)
                return false;
            int groupsCount = cmdControl.SettingsAndPSLGroupsCount;
            if (group > groupsCount || group < 1)
            {
                Logger.Error(string.Format("Wrong group number. Valid range is: 1-{0}.", groupsCount), true, false);
                return false;
            }


            ACourierBinaryPslFile file = new ACourierBinaryPslFile();


            // Create location to download file
            CreateUniqueFileName(ref pathToFile);

            // Made absolute after reservation so FileName and FilePath split a full path even when
            // the caller passed a relative one.
            pathToFile = Path.GetFullPath(pathToFile);
            file.Subdomain = group - 1;
            file.CrcType = crcType;
            file.FileName = Path.GetFileName(pathToFile);
            file.FilePath = Path.GetDirectoryName(pathToFile);



            int ret = -1;
            try
            {
                IConnectionParameters connParams = new ConnectionParameters();
                connData.CopyToConnectionParameters(connParams);


                ACourierPSLFile.mConnParameters = connParams;

                file.ProgressChanged += new EventHandler<AProgressMonitorEventArgs>(TransferProgressChanged);
                ret = file.DownloadExt();
                file.ProgressChanged -= new EventHandler<AProgressMonitorEventArgs>(TransferProgressChanged);

                if (ret != ErrorCode.NoError)
                {
                    Logger.Error(PSLTransferErrors.GetErrorMessage(ret),true,false);
                }
            }
            catch (Exception)
            {
            }
            finally
            {
                if (file != null)
                {
                    file.Dispose();
                    file = null;
                }
            }

            // Remove file if it is not completely downloaded
            if (ret != ErrorCode.NoError && File.Exists(pathToFile))
                File.Delete(pathToFile);

            return ret == ErrorCode.NoError;
        }



        /// <summary>
        /// Downloads the device's disturbance record list through a temporary file and copies the
        /// records into disturbanceList. The temporary file is deleted in every case. On failure it
        /// returns false and leaves disturbanceList empty, never null.
        /// </summary>
        public override bool GetDisturbanceRecords(TransferDeviceData device, out List<IDisturbance> disturbanceList)
        {
            disturbanceList = new List<IDisturbance>();

            ACourierDRFile drFile = new ACourierDRFile();
            string filename = Guid.NewGuid().ToString() + ".tmp";
            string filepath = Path.Combine(Path.GetTempPath(), filename);
            drFile.FileName = Path.GetFileName(filepath);
            drFile.FilePath = Path.GetDirectoryName(filepath);
            try
            {
                drFile.ProgressChanged += new EventHandler<AProgressMonitorEventArgs>(TransferProgressChanged);
                int retCode = drFile.Download();
                drFile.ProgressChanged -= new EventHandler<AProgressMonitorEventArgs>(TransferProgressChanged);
                if( retCode != ErrorCode.NoError )
                {
                    Logger.Error("Disturbances extraction failed", true,false);
                    return false;
                }



                disturbanceList = drFile.Collection.AsReadOnly().ToList();

            }
            catch (Exception x)
            {
                Logger.Error(x.Message, true, false);
                return false;
            }
            finally
            {
                drFile.Dispose();
                if (File.Exists(filepath))
                    File.Delete(filepath);
            }

            return true;
        }

        /// <summary>
        /// Lists or extracts disturbance records. A null disturbances argument only prints an
        /// ID/title table, and an empty device list gives a warning and true. Otherwise the
        /// selector is parsed into IDs and each found ID is written as a COMTRADE file under
        /// directoryPath. IDs not on the device are skipped with a warning. A write error stops the
        /// loop and gives false.
        /// </summary>
        public override bool ExtractDisturbance(TransferDeviceData device, string directoryPath, string comtradeFormat, string disturbances)
        {
            List<IDisturbance> disturbanceList = null;
            if (!GetDisturbanceRecords(device,out disturbanceList))
            {
                Logger.Error("Disturbances extraction failed", true, false);
                return false;
            }

            if (disturbanceList.Count < 1)
            {
                Logger.Warning("No disturbance records found.", true, false);
                return true;
            }

            // Print disturbances order
            if (disturbances == null)
            {
                Logger.Info("Disturbance records:", true,false);
                Logger.Info(string.Format(" {0,-5} | {1,-1} ", "ID", "Timestamp"),true,false);
                Logger.Info(new string('-', 40),true, false);
                foreach (IDisturbance item in disturbanceList)
                {
                    Logger.Info(string.Format(" {0,-5} | {1,-1} ", item.ID, item.Title), true, false);
                }

                return true;
            }


            List<int> extractFaults = new List<int>();

            try
            {
                // Parse list of disturbances to list of int
                // possible options:   "All", "Latest <number>", "<number>,<number>-<number>,<number>"

                if (disturbances == "All")
                {
                    foreach (var item in disturbanceList)
                    {
                        extractFaults.Add(item.ID);
                    }
                }
                else
                {
                    string latest = "Latest";
                    int latestIdx = disturbances.IndexOf(latest);
                    if (latestIdx >= 0)
                    {
                        // Removing the keyword leaves only the number, and int.Parse accepts the
                        // leftover spaces. Example: "Latest 3" leaves " 3", which parses as 3.
                        // Text before the keyword also stays in the string, so any such text makes
                        // the parse fail into the catch below.
                        int numberOfLatest = int.Parse(disturbances.Remove(latestIdx, latest.Length));  // remove 'Latest' string
                        if (numberOfLatest <= 0)
                        {
                            Logger.Error("'Latest' parameter must be positive.",true,false);
                            return false;
                        }
                        if (numberOfLatest > disturbanceList.Count)
                        {
                            if (disturbanceList.Count > 1)
                                Logger.Warning(string.Format("Only {0} disturbance records are available.", disturbanceList.Count), true, false);
                            else
                                Logger.Warning(string.Format("Only {0} disturbance record is available.", disturbanceList.Count), true, false);
                        }


                        for (int i = 0; i < disturbanceList.Count; i++)
                            extractFaults.Add(disturbanceList[i].ID);

                        // search for <numberOfLatest> the latest
                        extractFaults.Sort(delegate (int t1, int t2)
                        {
                            int i1 = Math.Abs(t1);
                            int i2 = Math.Abs(t2);
                            return (i1 > i2) ? -1 : ((i1 < i2) ? 1 : 0);
                        });

                        int remCount = extractFaults.Count() - numberOfLatest;
                        if (remCount > 0)
                        {
                            extractFaults.RemoveRange(numberOfLatest, remCount);
                        }

                    }
                    else
                    {
                        // Each comma-separated part is a single ID or a range "a-b" with
                        // optionally negative ends. Ranges are inclusive and work in either order.
                        // Example: "5-2" adds 2, 3, 4, 5, and "-3--1" adds -3, -2, -1. Duplicates
                        // are not removed, so the same ID can be written more than once.
                        string[] faults = disturbances.Split(',');
                        for (int j = 0; j < faults.Count(); j++)
                        {
                            Regex reRanges = new Regex(@"(-?\d+)-(-?\d+)");
                            Match reRangesMatch = reRanges.Match(faults[j]);
                            if (reRangesMatch.Success)
                            {
                                int start = int.Parse(reRangesMatch.Groups[1].Value);
                                int end = int.Parse(reRangesMatch.Groups[2].Value);
                                for (int i = Math.Min(start,end); i <= Math.Max(start,end); i++)
                                    extractFaults.Add(i);
                            }
                            else
                            {
                                int faultID = int.Parse(faults[j]);
                                extractFaults.Add(faultID);
                            }
                        }
                    }
                }
            }
            catch (Exception)
            {
                Logger.Error(string.Format("Parsing --disturbanceID {0} failed", disturbances), true, false);
                return false;
            }


            
            // Reached when "Latest" asked for nothing that exists; no file is written and the call
            // still succeeds.
            if (extractFaults.Count < 1)
                return true;




            ACourierDRFile drFile = new ACourierDRFile();
            int retCode = 0;
            try
            {

                foreach(int id in extractFaults)
                {
                    // Selector IDs are matched against the device list here, so IDs produced by a
                    // range but absent on the device only cause warnings.
                    IDisturbance item = disturbanceList.Find(c => c.ID == id);
                    if (item == null)
                    {
                        Logger.Warning(string.Format("Disturbance ID = {0} not found.", id), true, false);
                        continue;
                    }

                    // The output base name is generated from the record's title, and the ".CFG"
                    // probe below uses that base.
                    CourierDRFileNameGenerator nameGenerator =
                            new CourierDRFileNameGenerator(directoryPath, null, null, null, null);
                    string filename = nameGenerator.Generate(item.Title);
                    Logger.Info(string.Format("Extracting disturbance ID = {0} to '{1}.cfg' file...", id, filename), true,false);

                    // Create location to download file

                    string pathCFG = Path.Combine(directoryPath,  filename + ".CFG");
                    try
                    {
                        // Creating and deleting an empty .CFG file checks that the directory is
                        // writable before the download starts; a failure there ends the whole
                        // extraction with false.
                        File.Create(pathCFG).Dispose();
                    }
                    catch (Exception x)
                    {
                        
                        Logger.Error(x.Message,true,false);
                        retCode = -1;
                        break;
                    }
                    if (File.Exists(pathCFG))
                        File.Delete(pathCFG);



                    // One ACourierDRFile serves every record, so its cancel state is cleared
                    // before each write.
                    drFile.ResetCancel();

                    drFile.FileName = filename;
                    drFile.FilePath = directoryPath;
                    drFile.FileFormatAsText = comtradeFormat;
                    drFile.ProgressChanged += new EventHandler<AProgressMonitorEventArgs>(TransferProgressChanged);
                    retCode = drFile.WriteSingleDR(item, false);
                    drFile.ProgressChanged -= new EventHandler<AProgressMonitorEventArgs>(TransferProgressChanged);



                    if (retCode != ErrorCode.NoError)
                    {
                        Logger.Error("Saving disturbances failed",true,false);
                        return false;
                    }
                }


                

            }
            catch (Exception)
            {
                retCode = -1;
            }
            finally
            {
                drFile.Dispose();
            }

            return retCode == ErrorCode.NoError;
        }

        /// <summary>
        /// Closes the proxy only when it reports an open connection; an already closed connection
        /// counts as success.
        /// </summary>
        public override bool EndConnection()
        {

            bool isClosed = true;
            if (this.connProxy.IsConnectionOpened)
                isClosed = this.connProxy.Close();

            return isClosed;
        }

        public override string GetSupportedDeviceFamily()
        {
            return SUPPORTED_DEV_FAMILY;
        }

        /// <summary>
        /// Runs its body only once, shutting down the native SAR bridge; the return value of the
        /// shutdown is not checked here.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (!disposed)
            {


                ShutSARBridge();

                disposed = true;
            }
        }

        /// <summary>
        /// Identifies the connected device by loading its properties and copying the known keys
        /// into a new TransferCourierDeviceData. Missing keys leave the corresponding fields at
        /// their defaults. Returns (false, null) if the properties cannot be loaded.
        /// </summary>
        private (bool, TransferDeviceData) LoadDeviceData()
        {
            Logger.Debug("Identyfing device...",false,false);


            // identify device
            if (!this.deviceProps.Load())
            {
                Logger.Debug("Could not identify device.",false,false);
                return (false,null);
            }

                
            // get devices info
            var courierData = new TransferCourierDeviceData();
            if (this.deviceProps.Properties.ContainsKey("ModelType"))
                courierData.Type = this.deviceProps.Properties["ModelType"];
            if (this.deviceProps.Properties.ContainsKey("ModelName"))
                courierData.Model = this.deviceProps.Properties["ModelName"];
            // The same "Description" property feeds both Description and PlantReference.
            if (this.deviceProps.Properties.ContainsKey("Description"))
                courierData.Description = this.deviceProps.Properties["Description"];
            if (this.deviceProps.Properties.ContainsKey("Description"))
                courierData.PlantReference = this.deviceProps.Properties["Description"];
            if (this.deviceProps.Properties.ContainsKey("SerialNumber"))
                courierData.SerialNumber = this.deviceProps.Properties["SerialNumber"];
            if (this.deviceProps.Properties.ContainsKey("SoftwareReference"))
                courierData.SoftwareReference = this.deviceProps.Properties["SoftwareReference"];
            if (this.deviceProps.Properties.ContainsKey("DeviceBanner"))
                courierData.Banner = this.deviceProps.Properties["DeviceBanner"];

            if (this.deviceProps.Properties.ContainsKey("CalvitecPx40Edition"))
            {
                string calvitecPx40EditionVal = this.deviceProps.Properties["CalvitecPx40Edition"];
                // Property values "0", "1" and "2" map to NonCalvitec, Edition 1 and Edition 2;
                // any other text maps to Other, which no file or bank operation accepts.
                switch (calvitecPx40EditionVal)
                {
                    case "0":
                        courierData.CalvitecPx40Edition = TransferCourierDeviceData.CalvitecEdition.NonCalvitec;
                        break;

                    case "1":
                        courierData.CalvitecPx40Edition = TransferCourierDeviceData.CalvitecEdition.Edition_1;
                        break;

                    case "2":
                        courierData.CalvitecPx40Edition = TransferCourierDeviceData.CalvitecEdition.Edition_2;
                        break;

                    default:
                        courierData.CalvitecPx40Edition = TransferCourierDeviceData.CalvitecEdition.Other;
                        break;
                }



                // IEC 61850 support is worked out from the model name, and only when the edition
                // property is present; otherwise IsIEC61850Supported keeps its default.
                courierData.IsIEC61850Supported = DriverManager.IsIEC61850Protocol(courierData.Model);
            }

            var device = courierData;


            Logger.Debug("Device identified:",false,false);
            Logger.Debug( courierData.ToString(), false,false);
            
            return (true, device);
        }

        /// <summary>
        /// On a failed test it logs the proxy's status messages and closes the connection, so
        /// callers need not call EndConnection after a false result.
        /// </summary>
        private bool TestProxyConnection(IConnectionProxy connProxy)
        {
            if (!connProxy.Test())
            {
                Logger.Debug("Testing connection failed.",false,false);
                this.LogMessagesFromConnectionProxy(connProxy);

                Logger.Debug("Closing connection...",false,false);
                connProxy.Close();
                Logger.Debug("Connection closed.",false,false);

                return false;
            }


            Logger.Debug("Testing connection succeeded.",false,false);
            return true;
        }

        /// <summary>
        /// A null proxy is reported the same way as a failed open, so calling this before Init
        /// produced a proxy gives false instead of throwing here.
        /// </summary>
        private bool OpenProxyConnection(IConnectionProxy connProxy)
        {
            Logger.Debug("Opening connection...",false,false);
            if (connProxy == null || !connProxy.Open())
            {
                Logger.Debug("Opening connection failed.",false,false);
                this.LogMessagesFromConnectionProxy(connProxy);
                return false;
            }

            Logger.Debug("Opening connection succeeded.",false,false);
            return true;
        }





        /// <summary>
        /// Loads the relay-type list only when the static cache is null or empty, so later Init
        /// calls on any instance reuse it. A failed load resets the cache to null, so the next Init
        /// tries again.
        /// </summary>
        private bool PreloadDataModels()
        {
            // Connection to device
            Logger.Debug("Loading Courier Types...",false,false);

            if (datamodelsTypes == null || datamodelsTypes.Count() == 0)
            {
                datamodelsTypes = new ATransferCourierRelayTypeCollection();
                if (!datamodelsTypes.Load())
                {
                    Logger.Debug("Loading Courier Types failed.",false,false);
                    datamodelsTypes = null;
                    return false;
                }
            }

            Logger.Debug("Loading Courier Types succeded.",false,false);
            return true;
        }
        /// <summary>
        /// Attaches the three handlers to the shared DeviceAuthenticationRequestHandler singleton,
        /// which raises the event that matches the device's authentication edition; each handler
        /// answers it from this instance's username and password.
        /// </summary>
        private bool InitCSHandling()
        {
            DeviceAuthenticationRequestHandler authentHandler = DeviceAuthenticationRequestHandler.Instance;
            authentHandler.PasswordRequiredCSEd1 += new DeviceAuthenticationRequestHandler.PasswordRequiredCSEd1Delegate(Auth_PasswordRequiredCSEd1);
            authentHandler.UsernameAndPasswordRequiredCSEd2 += new DeviceAuthenticationRequestHandler.UsernameAndPasswordRequiredCSEd2Delegate(Auth_UsernameAndPasswordRequiredCSEd2);
            authentHandler.UsernameAndPasswordRequiredCSEd3 += new DeviceAuthenticationRequestHandler.UsernameAndPasswordRequiredCSEd3Delegate(Auth_UsernameAndPasswordRequiredCSEd3);
            return true;
        }
        /// <summary>
        /// Answers an edition 3 login prompt. The username check passes when any offered username
        /// occurs within the configured username; otherwise the offered users are listed in an
        /// error and login is refused. The password is right-padded with spaces to the device
        /// maximum; for example "abc" with a maximum of 8 becomes "abc" plus five spaces, and a
        /// longer password is not shortened. Modes other than Password and UsernameAndPassword are
        /// refused.
        /// </summary>
        private bool Auth_UsernameAndPasswordRequiredCSEd3(object sender, UsernameAndPasswordCSEd3EventArgs e)
        {
            
            if (!e.AvailableUsernames.Any(username.Contains))
            {
                Logger.Error(string.Format("Invalid username. Please select one of the users: {0}",
                    String.Join(", ", e.AvailableUsernames)),true,true);
                return false;
            }

            var warning = CyberSecurityErrors.GetWarningForCSEd3(e);
            if (!string.IsNullOrEmpty(warning))
            {
                Logger.Warning(warning,true,true);
            }




            // set password
            e.Password = password.PadRight(e.MaxPasswordLength, ' ');

            if (e.AuthentMode != DeviceAuthenticationRequestHandler.AuthenticationMode.Password &&
                e.AuthentMode != DeviceAuthenticationRequestHandler.AuthenticationMode.UsernameAndPassword)
            {
                return false;
            }


            // set username
            e.CurrentUsername = (username.Length<= e.MaxUsernameLenght) ? username : username.Substring(0,e.MaxUsernameLenght);

            return true;
        }


        /// <summary>
        /// Answers an edition 2 login prompt. It always returns true and sets the space-padded
        /// password. It selects the user by index, matching the trimmed configured username
        /// case-insensitively against the trimmed offered names. UserIndex is set only when exactly
        /// one name matches; with none or several it keeps whatever value the event args already
        /// held.
        /// </summary>
        private bool Auth_UsernameAndPasswordRequiredCSEd2(object sender, UsernameAndPasswordEventArgs e)
        {

            var warning = CyberSecurityErrors.GetWarningForCSEd2(e);
                
            if (!string.IsNullOrEmpty(warning))
            {
                Logger.Warning(warning, true, true);
            }


            // set password
            e.Password = password.PadRight(e.MaxPasswordLength, ' ');

            var found = e.AvailableUsernames.Select( (v,i) => new IndexedItem<int,string>(i,v)).Where(x => x.Value.Trim(' ').Equals(this.username.Trim(' '), StringComparison.InvariantCultureIgnoreCase)).Select(x => x.Index);

            if(found.Count() == 1)
            {
                e.UserIndex = found.Single();
            }

            return true;
        }

        /// <summary>
        /// Answers an edition 1 password prompt with the space-padded password. An unsupported
        /// authentication mode increments loginErrorCounter and refuses. After that, every later
        /// prompt on the same connection is refused too, until OpenConnection resets the counter.
        /// </summary>
        private bool Auth_PasswordRequiredCSEd1(object sender, PasswordEventArgs e)
        {
            var warning = CyberSecurityErrors.GetPasswordWarning(e);
            if (!string.IsNullOrEmpty(warning))
            {
                Logger.Warning(warning, true, true);
            }




            // set password
            e.Password = password.PadRight(e.MaxPasswordLength, ' ');

            if (e.AuthentMode != DeviceAuthenticationRequestHandler.AuthenticationMode.Password &&
                e.AuthentMode != DeviceAuthenticationRequestHandler.AuthenticationMode.UsernameAndPassword)
            {
                loginErrorCounter++;
                return false;
            }
            if (loginErrorCounter > 0)
                return false;



            return true;
        }

        /// <summary>
        /// Shared progress handler that each transfer object subscribes to only for the length of
        /// its own transfer; it forwards current and maximum progress to the base class
        /// notification.
        /// </summary>
        void TransferProgressChanged(object sender, AProgressMonitorEventArgs e)
        {
            OnTransferProgressChanged(e.ProgressCurrent, e.ProgressMax);
        }
        /// <summary>
        /// Prepares the native settings-file layer. It fails if the C32CS COM component is not
        /// registered; otherwise it gives the data-model directory to ACourierFileDll, and any
        /// non-success code fails Init.
        /// </summary>
        private bool InitSARBridge(string pathToDatamodels)
        {
            Logger.Debug("Courier SAR Bridge initialization...",false,false);




            if (!DriverManager.CheckC32CSInstalled())
            {
                Logger.Debug("C32CS COM component not registered.",false,false);
                return false;
            }
                


            int ret = ACourierFileDll.SetDataModelsPath(pathToDatamodels);
            if (ret != ErrorCode.NoError)
            {
                Logger.Debug("ACourierFileDll::SetDataModelsPath() failed: " + ret + ".",false,false);
                return false;
            }












            

            Logger.Debug("Courier SAR Bridge initialization succeded.",false,false);
            return true;
        }

        /// <summary>
        /// Passes the data-model directory to the native DNP layer; any code other than
        /// ErrorCode.NoError fails Init.
        /// </summary>
        private bool InitDNPBridge(string pathToDatamodels)
        {
            Logger.Debug("Courier DNP Bridge initialization...",false,false);
            int ret = ACourierDNPDll.SetDataModelsPath(pathToDatamodels);
            if (ret != ErrorCode.NoError)
            {
                Logger.Debug("ACourierPSLDll::SetDataModelsPath() failed: " + ret + ".",false,false);
                return false;
            }
            Logger.Debug("Courier DNP Bridge initialization succeded.",false,false);
            return true;
        }
        /// <summary>
        /// Creates one PSLFactory and stores it, as IPSLEdFileOpsEx2, in the static fields of both
        /// PSL file classes, so all instances share it. It returns at once when both fields are
        /// already set, and fails if the factory does not implement the interface or its
        /// construction throws.
        /// </summary>
        private bool InitPSLBridge()
        {
            Logger.Debug("Courier PSL Bridge initialization...",false,false);
            if (ACourierPSLFile.mPSLEdFileOpsEx2 != null && ACourierBinaryPslFile.mPSLEdFileOpsEx2 != null)
                return true;

            try
            {
                PSLFactory pslFact = new PSLFactory();
                if (ACourierPSLFile.mPSLEdFileOpsEx2 == null)
                {
                    ACourierPSLFile.mPSLEdFileOpsEx2 = pslFact as IPSLEdFileOpsEx2;
                    if (ACourierPSLFile.mPSLEdFileOpsEx2 == null)
                        return false;
                }

                if (ACourierBinaryPslFile.mPSLEdFileOpsEx2 == null)
                {
                    ACourierBinaryPslFile.mPSLEdFileOpsEx2 = pslFact as IPSLEdFileOpsEx2;
                    if( ACourierBinaryPslFile.mPSLEdFileOpsEx2 == null )
                        return false;
                }
            }
            catch (System.Exception)
            {
                return false;
            }
            Logger.Debug("Courier PSL Bridge initialization succeded.",false,false);
            return true;
        }
        /// <summary>
        /// Shuts down the native settings-file layer; called from Dispose, and a failure is only
        /// logged at debug level.
        /// </summary>
        private bool ShutSARBridge()
        {
            int ret = ACourierFileDll.CFWShut();
            if (ret != ErrorCode.NoError)
            {
                Logger.Debug("ACourierFileDll::CFWShut() failed: " + ret + ".",false,false);
                return false;
            }
            return true;
        }


        /// <summary>
        /// Picks the data model name for a settings transfer in three steps. It finds the cached
        /// relay type whose name equals device.Type, and loads its models. It then loads the
        /// language versions of every model whose key matches device.Model, where '?' acts as a
        /// wildcard; when several keys match, the last one wins. Finally it returns the data model
        /// of the language whose name equals lang case-insensitively, or the first language entry
        /// when none does. A missing type or model throws "Data model not found.".
        /// </summary>
        private string FindDataModel(TransferDeviceData device, string lang)
        {
            ARelayModelCollection reModelCollection = null;
            ALangDescCollection localVersions = null;

            if (IsSupportedType(datamodelsTypes, device.Type))
            {
                foreach (ARelayType type in datamodelsTypes)
                {
                    if (type.Name == device.Type)
                    {
                        type.Models.Load();
                        reModelCollection = type.Models;
                        break;
                    }
                }
            }
            if (reModelCollection == null)
                throw new Exception("Data model not found.");


            foreach (ARelayModel relayModel in reModelCollection)
            {
                if (Studio.Data.Facade.DataFacade.CompareDeviceModel(relayModel.Key, device.Model, '?'))
                {
                    var vers = reModelCollection[relayModel.Key].Languages;
                    if (vers != null)
                    {
                        vers.Load();
                        localVersions = vers;
                    }
                }
            }

            if(localVersions == null)
                throw new Exception("Data model not found.");



            // check lang
            var found = localVersions.Where(x => x.Name.Equals(lang,StringComparison.InvariantCultureIgnoreCase));
            // Single throws when two language entries share the requested name, so names are
            // expected to be unique within one model.
            if (found.Any())
                return found.Single().DataModel;

            return localVersions[0].DataModel;
        }
        /// <summary>
        /// Logs every status message from the proxy at one level, Error if the proxy reports an
        /// error and Info otherwise.
        /// </summary>
        private void LogMessagesFromConnectionProxy(IConnectionProxy connProxy)
        {
            (bool isError, string[] messages) = ConnectionErrors.GetConnectionStatusMessages(connProxy, false);
            if (messages != null && messages.Length != 0)
            {
                for (int i = 0; i < messages.Length; i++)
                {
                    if( isError )
                        Logger.Error(messages[i],true,false);
                    else
                        Logger.Info(messages[i],true,false);

                }
            }
        }

        /// <summary>
        /// Exact, case-sensitive name match of the device type against the cached relay types.
        /// </summary>
        private bool IsSupportedType(ACourierRelayTypeCollection collection, string type)
        {
            foreach (var rType in collection)
            {
                if (rType.Name == type)
                    return true;
            }
            return false;
        }
















        /// <summary>
        /// Command controller built on the connection proxy during Init. It supplies groups,
        /// control-input commands and log-off, so it is null until Init has fully succeeded.
        /// </summary>
        protected ATransferCourierCommandControl cmdControl;
    }
}
