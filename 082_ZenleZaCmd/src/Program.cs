/*
 * Command-line entry point. It installs a resolver that loads certain assemblies from an installed
 * configurator folder found in the registry, parses the arguments, loads the XML global config and
 * validates it against a schema, and applies command-line overrides. It then runs the parsed
 * commands in order. Each command builds its own config from the global one plus any option
 * entries after it. It then starts a worker on a new thread and joins it, so commands run strictly
 * one after another. Ctrl+C asks the running worker and the command loop to stop. TransferManagers
 * maps a device family name to a manager registered in a Unity container.
 */
using ZenleZa.Cmd.CmdHelpers;
using System;
using System.Collections.Generic;
using System.IO;
using System.Reflection;
using ZenleZa.TransferCourier;
using ZenleZa.Transfer.Common;
using Microsoft.Win32;
using System.Diagnostics;
using System.Xml;
using System.Xml.Schema;
using System.Xml.Serialization;
using ZenleZa.Data;
using ZenleZa.Transfer.Common.Interface;
using Unity;
using Melrovex.Globalization;

namespace ZenleZa.Cmd
{
    class Program
    {
        /// <summary>
        /// One field per worker kind lets CancelProcess reach whichever worker is running. Each
        /// field is assigned before its thread starts.
        /// </summary>
        static CmdSettingsTransfersWorker settingsTransferWorker;
        static CmdCellReaderWorker cellReaderWorker;
        static CmdCellWriterWorker cellWriterWorker;
        static CmdCidMclTransferWorker cidMclTransferWorker;
        static CmdCidMclTransferWorker bankSwitcherWorker;
        static CmdPslTransferWorker pslTransferWorker;
        static CmdDisturbanceReaderWorker disturbanceReaderWorker;
        static CmdEventsReaderWorker eventsReaderWorker;
        /// <summary>
        /// Set by the cancel handler on another thread and read by the command loop, hence
        /// volatile.
        /// </summary>
        static volatile bool stopRequested;

        /// <summary>
        /// Holds the first schema error reported during deserialization. DeserializeAndValidate
        /// rethrows it once reading has finished.
        /// </summary>
        static Exception schemaException;

        /// <summary>
        /// This method is ensure that the required assemblies exist even if the 
        /// application is not running in the folder it is installed the folder where there are the required assemblies
        /// </summary>
        static int Main(string[] args)
        {
            // Set up first so that parser and config errors below can be logged.
            Logger.Init(new ConsoleLogger());

            // Runs only when normal assembly loading fails. Returning null for names outside the
            // list lets that failure go ahead unchanged.
            AppDomain.CurrentDomain.AssemblyResolve += delegate (object sender, ResolveEventArgs e)
            {
                AssemblyName assemblyName = new AssemblyName(e.Name);

                List<string> missingAssemblies = new List<string>() {
                    "CIDLib",
                    "CommunicationsLib",
                    "IEC61850_IED_Configurator",
                    "MCLLib",
                    "SCLLib",
                    "gMsgBox"
                };

                if (!missingAssemblies.Contains(assemblyName.Name))
                {
                    return null;
                }

                RegistryKey softwareKey = null;

                // Without this key the listed assemblies cannot be found, and null is returned.
                softwareKey = Registry.LocalMachine.OpenSubKey(@"Software\Zallanex Electric\IED Configurator");

                if (softwareKey == null)
                {
                    return null;
                }

                // The directory part of this registry path is where the listed assemblies are
                // loaded from.
                string iedPath = (string)softwareKey.GetValue("Path", "");

                string fileExtension;

                // The configurator assembly is loaded from an executable, and the others from DLL
                // files.
                if (assemblyName.Name == "IEC61850_IED_Configurator")
                {
                    fileExtension = ".exe";
                }
                else
                {
                    fileExtension = ".dll";
                }

                return Assembly.LoadFrom(Path.Combine(Path.GetDirectoryName(iedPath), assemblyName.Name + fileExtension));
            };

            CmdConfig cmdConfig = null;

            try
            {
                // A parse exception gives exit code -1. A null result means there is nothing to
                // run and gives 0.
                cmdConfig = CmdParser.Process(args);
            }
            catch (Exception e)
            {
                Logger.Error(e.Message);
                return -1;
            }

            if (cmdConfig == null)
            {
                return 0;
            }

            GlobalConfig config;

            try
            {
                // Any read, schema or deserialization error ends the program with -1.
                config = DeserializeAndValidate(cmdConfig.ConfigFileName);
            }
            catch (Exception e)
            {
                Logger.Error(e.Message);
                return -1;
            }

            // Language resources are registered before any worker runs.
            InitTortenorStudioLanguageResources();

            // Each override replaces the config file's value only when it was given on the command
            // line.
            if (!string.IsNullOrEmpty(cmdConfig.LogFolderPath))
            {
                config.LogFolderPath = cmdConfig.LogFolderPath;
            }

            if (!string.IsNullOrEmpty(cmdConfig.PreferredDataModelLanguage))
            {
                config.PreferredDataModelLanguage = cmdConfig.PreferredDataModelLanguage;
            }

            if (!string.IsNullOrEmpty(cmdConfig.DataModelsFolderPath))
            {
                config.DataModelsFolderPath = cmdConfig.DataModelsFolderPath;
            }

            // Set after the overrides so that a log folder given on the command line takes effect.
            Logger.SetLogDirectory(config.LogFolderPath);

            if (config.DataModelsFolderPath.Length > 0)
            {
                Logger.Info($"Data models folder '{config.DataModelsFolderPath}'.");
            }

            // Until this point Ctrl+C ends the process in the default way. From here,
            // CancelProcess cancels termination and requests a stop instead.
            Console.CancelKeyPress += new ConsoleCancelEventHandler(CancelProcess);

            try
            {
                // Used by commands that read cmdParamList[0], so a missing parameter gives a clear
                // error instead of an index exception.
                Action<List<string>> actionCheckIfNotEmpty = (x) =>
                {
                    if (x.Count == 0)
                    {
                        throw new Exception("Invalid command line.");
                    }
                };

                // stopRequested is checked before each command. Commands that take option entries
                // advance cmdIdx past them, so the loop's increment moves on to the next real
                // command.
                for (int cmdIdx = 0; cmdIdx < CmdParser.GetCommandNum() && !stopRequested; cmdIdx++)
                {
                    (string cmdName, List<string> cmdParamList) = CmdParser.GetCommand(cmdIdx);
                    if (cmdName == null)
                    {
                        throw new Exception($"Unrecognized command '{cmdName}'.");
                    }

                    switch (cmdName)
                    {
                        // Example: "--extractcell [1A] --outcell out.txt --continueOnMissingCell"
                        // starts at index 0 and reads index 1 as --outcell. It peeks at index 2,
                        // finds the flag and moves to 2, and the loop continues at 3.
                        case "--extractcell":
                            {
                                (string outcell, List<string> paramList) = CmdParser.GetCommand(++cmdIdx);
                                if (outcell != "--outcell" || paramList.Count < 1)
                                {
                                    throw new Exception($"'--outcell' parameter is missing.");
                                }

                                (string continueOnMissingCell, List<string> dummy) = CmdParser.GetCommand(cmdIdx + 1);
                                // The next entry is consumed only when it is
                                // "--continueOnMissingCell", so any other command placed there
                                // still runs.
                                bool bContinueOnMissingCell = (continueOnMissingCell == "--continueOnMissingCell");
                                if (bContinueOnMissingCell)
                                {
                                    cmdIdx++;
                                }

                                // cmdParamList holds cells or cell files, and paramList[0] is the
                                // output file path.
                                var cellReaderConfig = new CellReaderConfig(config, cmdParamList, paramList[0], bContinueOnMissingCell);
                                // Also rejects input whose parameters and files held only blank
                                // lines.
                                if (cellReaderConfig.cells.Count < 1)
                                {
                                    throw new Exception("Cells to extract are not defined.");
                                }

                                // The worker field is assigned before the thread starts so a
                                // Ctrl+C during the join can stop it.
                                cellReaderWorker = new CmdCellReaderWorker();
                                var workerThread1 = new System.Threading.Thread(cellReaderWorker.DoWork);
                                workerThread1.Start(cellReaderConfig);
                                workerThread1.Join();
                                break;
                            }
                        // Follows the same optional-flag peek as --extractcell, but takes no
                        // output file.
                        case "--sendcell_expert":
                            {
                                (string continueOnMissingCell, List<string> dummy) = CmdParser.GetCommand(cmdIdx + 1);
                                bool bContinueOnMissingCell = (continueOnMissingCell == "--continueOnMissingCell");
                                if (bContinueOnMissingCell)
                                {
                                    cmdIdx++;
                                }

                                var cellWriterConfig = new CellWriterConfig(config, cmdParamList, bContinueOnMissingCell);
                                if (cellWriterConfig.cells.Count < 1)
                                {
                                    throw new Exception("Cells to send are not defined.");
                                }

                                cellWriterWorker = new CmdCellWriterWorker();
                                var workerThread2 = new System.Threading.Thread(cellWriterWorker.DoWork);
                                workerThread2.Start(cellWriterConfig);
                                workerThread2.Join();
                                break;
                            }
                        case "--extract":
                        case "--send":
                            {
                                // One config type serves both commands; the command name selects
                                // the direction.
                                var transferConfig = new TransferConfig(config, cmdParamList, cmdName == "--extract" ? TransferConfig.TransferDirection.Extract : TransferConfig.TransferDirection.Send);

                                settingsTransferWorker = new CmdSettingsTransfersWorker();
                                var workerThread3 = new System.Threading.Thread(settingsTransferWorker.DoWork);
                                workerThread3.Start(transferConfig);
                                workerThread3.Join();

                                break;
                            }
                        case "--sendMCL":
                        case "--sendCID":
                            {
                                actionCheckIfNotEmpty(cmdParamList);

                                var fileType = (cmdName == "--sendMCL") ? FileType.MCL : FileType.CID;
                                // The last two arguments are false for sending: no active bank and
                                // not an extraction.
                                var transferConfig = new CidMclTransferConfig(config, cmdParamList[0], fileType, false, false);

                                cidMclTransferWorker = new CmdCidMclTransferWorker();
                                var workerThread4 = new System.Threading.Thread(cidMclTransferWorker.DoWork);
                                workerThread4.Start(transferConfig);
                                workerThread4.Join();
                                break;
                            }
                        case "--extractMCL":
                        case "--extractCID":
                        case "--extractActiveMCL":
                        case "--extractActiveCID":
                            {
                                FileType fileType;
                                // The file type comes from "MCL" in the name, with CID otherwise,
                                // and "Active" in the name selects the active bank. Example:
                                // "--extractActiveCID" gives CID with the active bank.
                                if (cmdName.Contains("MCL"))
                                {
                                    fileType = FileType.MCL;
                                }
                                else
                                {
                                    fileType = FileType.CID;
                                }

                                var activebank = cmdName.Contains("Active");

                                actionCheckIfNotEmpty(cmdParamList);

                                var transferConfig = new CidMclTransferConfig(config, cmdParamList[0], fileType, activebank, true);

                                cidMclTransferWorker = new CmdCidMclTransferWorker();
                                var workerThread5 = new System.Threading.Thread(cidMclTransferWorker.DoWork);
                                workerThread5.Start(transferConfig);
                                workerThread5.Join();
                                break;
                            }
                        case "--switchbanks":
                            {
                                // This config constructor takes no file path; bank switching needs
                                // only the global config.
                                var transferConfig = new CidMclTransferConfig(config, true);

                                bankSwitcherWorker = new CmdCidMclTransferWorker();
                                var workerThread6 = new System.Threading.Thread(bankSwitcherWorker.DoWork);
                                workerThread6.Start(transferConfig);
                                workerThread6.Join();
                                break;
                            }
                        case "--sendPSL":
                            {
                                actionCheckIfNotEmpty(cmdParamList);

                                var transferConfig = new PslTransferConfig(config, cmdParamList[0], PslTransferConfig.TransferDirection.Send);

                                (string group, List<string> paramList) = CmdParser.GetCommand(++cmdIdx);
                                if (group != "--group" || paramList.Count < 1)
                                {
                                    throw new Exception($"'--group' parameter is missing.");
                                }

                                if (!Int32.TryParse(paramList[0].Replace("group", ""), out transferConfig.mGroup))
                                {
                                    throw new Exception($"Group number should be an integer.");
                                }

                                (string crc, List<string> paramList2) = CmdParser.GetCommand(++cmdIdx);
                                if (crc != "--crc" || paramList2.Count < 1)
                                {
                                    throw new Exception($"'--crc' parameter is missing.");
                                }

                                // The CRC name must match one of these three spellings exactly,
                                // case included.
                                switch (paramList2[0])
                                {
                                    case "EnhancedLogic":
                                        {
                                            transferConfig.mCrcType = PslTransferConfig.CrcType.EnhancedLogic;
                                            break;
                                        }
                                    case "Logic":
                                        {
                                            transferConfig.mCrcType = PslTransferConfig.CrcType.Logic;
                                            break;
                                        }
                                    case "Full":
                                        {
                                            transferConfig.mCrcType = PslTransferConfig.CrcType.Full;
                                            break;
                                        }
                                    default:
                                        throw new Exception($"Invalid crc parameter '{paramList2[0]}'.");
                                }

                                pslTransferWorker = new CmdPslTransferWorker();
                                var workerThread7 = new System.Threading.Thread(pslTransferWorker.DoWork);
                                workerThread7.Start(transferConfig);
                                workerThread7.Join();

                                break;
                            }
                        case "--extractPSL":
                            {
                                actionCheckIfNotEmpty(cmdParamList);

                                var transferConfig = new PslTransferConfig(config, cmdParamList[0], PslTransferConfig.TransferDirection.Extract);

                                (string group, List<string> paramList) = CmdParser.GetCommand(++cmdIdx);
                                if (group != "--group" || paramList.Count < 1)
                                {
                                    throw new Exception($"'--group' parameter is missing.");
                                }

                                if (!Int32.TryParse(paramList[0].Replace("group", ""), out transferConfig.mGroup))
                                {
                                    throw new Exception($"Group number should be an integer.");
                                }

                                // Extraction has no --crc option and always uses EnhancedLogic.
                                transferConfig.mCrcType = PslTransferConfig.CrcType.EnhancedLogic;

                                pslTransferWorker = new CmdPslTransferWorker();
                                var workerThread8 = new System.Threading.Thread(pslTransferWorker.DoWork);
                                workerThread8.Start(transferConfig);
                                workerThread8.Join();

                                break;
                            }

                        case "--showDisturbances":
                            {
                                // An empty path with ShowList set lists the device's disturbances
                                // instead of extracting them.
                                var disturbanceReaderConfig = new DisturbanceReaderConfig(config, "");
                                disturbanceReaderConfig.ShowList = true;

                                disturbanceReaderWorker = new CmdDisturbanceReaderWorker();
                                var workerThread9 = new System.Threading.Thread(disturbanceReaderWorker.DoWork);
                                workerThread9.Start(disturbanceReaderConfig);
                                workerThread9.Join();
                                break;
                            }
                        case "--extractDisturbances":
                            {
                                actionCheckIfNotEmpty(cmdParamList);

                                var disturbanceReaderConfig = new DisturbanceReaderConfig(config, cmdParamList[0]);

                                (string comtradeFormat, List<string> paramList) = CmdParser.GetCommand(++cmdIdx);
                                if (comtradeFormat != "--comtradeFormat" || paramList.Count < 1)
                                {
                                    throw new Exception($"'--comtradeFormat' parameter is missing.");
                                }

                                disturbanceReaderConfig.ComtradeFormat = paramList[0].Trim();

                                (string disturbanceID, List<string> paramList2) = CmdParser.GetCommand(++cmdIdx);
                                if (disturbanceID != "--disturbanceID" || paramList2.Count < 1)
                                {
                                    throw new Exception($"'--disturbanceID' parameter is missing.");
                                }

                                disturbanceReaderConfig.Disturbances = string.Join(" ", paramList2.ToArray());

                                disturbanceReaderWorker = new CmdDisturbanceReaderWorker();
                                var workerThread10 = new System.Threading.Thread(disturbanceReaderWorker.DoWork);
                                workerThread10.Start(disturbanceReaderConfig);
                                workerThread10.Join();

                                break;
                            }

                        case "--extractEvents":
                            {
                                actionCheckIfNotEmpty(cmdParamList);

                                var eventsReaderConfig = new EventsReaderConfig(config, cmdParamList[0]);

                                (string whatEvents, List<string> paramList) = CmdParser.GetCommand(++cmdIdx);

                                switch (whatEvents)
                                {
                                    case "--latest":
                                        {
                                            if (paramList.Count < 1)
                                            {
                                                throw new Exception($"'--latest' parameter is missing.");
                                            }

                                            // Int32.Parse throws on a non-integer. The outer catch
                                            // logs the message, and no worker runs.
                                            eventsReaderConfig.EventsNumToExtract = Int32.Parse(paramList[0]);
                                            break;
                                        }

                                    case "--dateFrom":
                                        {
                                            if (paramList.Count < 1)
                                            {
                                                throw new Exception($"'--dateFrom' parameter is missing.");
                                            }

                                            Utils.ParseDate(paramList, ref eventsReaderConfig.DateFrom);

                                            (string dateTo, List<string> paramList2) = CmdParser.GetCommand(++cmdIdx);
                                            if (dateTo != "--dateTo" || paramList2.Count < 1)
                                            {
                                                throw new Exception($"'--dateTo' parameter is missing.");
                                            }

                                            Utils.ParseDate(paramList2, ref eventsReaderConfig.DateTo);

                                            break;
                                        }
                                    default:
                                        throw new Exception($"'--latest' or '--dateFrom' parameter expected.");
                                }

                                eventsReaderWorker = new CmdEventsReaderWorker();
                                var workerThread11 = new System.Threading.Thread(eventsReaderWorker.DoWork);
                                workerThread11.Start(eventsReaderConfig);
                                workerThread11.Join();
                                break;
                            }
                        default:
                            throw new Exception($"Unrecognized command '{cmdName}'.");
                    }
                }
            }
            catch (DllNotFoundException e)
            {
                Logger.Error(e.ToString());
                return -1;
            }
            catch (Exception e)
            {
                Logger.Error(e.Message);
                // When the logger has counted errors, the exit code is that count negated;
                // otherwise it is -1.
                if (Logger.ErrorCounter() > 0)
                {
                    return -Logger.ErrorCounter();
                }

                return -1;
            }

            // Normal end: 0 when no errors were logged; for example, two logged errors give -2.
            return -Logger.ErrorCounter();
        }

        static void InitTortenorStudioLanguageResources()
        {
            // The resource folder is resolved relative to the executable's directory, not the
            // working directory.
            string rootTransferPath = Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location);
            LanguageResources.AddLanguageSetInfo(new LanguageSetInfo("Studio",
                Path.Combine(rootTransferPath, @"Globalization\Studio"),
                "Studio.ui",
                "en-GB",
                LanguageResources.entrySelectionPolicies.IGNORE,
                "English"));
        }

        /// <summary>
        /// Each worker stops before its next device, and no further command starts.
        /// </summary>
        private static void CancelProcess(object sender, ConsoleCancelEventArgs e)
        {
            // Cancelling termination keeps the process alive, so the current device finishes and
            // its connection is closed.
            e.Cancel = true;
            stopRequested = true;
            Logger.Info("Stopping the operation...");
            if (settingsTransferWorker != null)
            {
                settingsTransferWorker.Stop();
            }
            if (cellReaderWorker != null)
            {
                cellReaderWorker.Stop();
            }
            if (cellWriterWorker != null)
            {
                cellWriterWorker.Stop();
            }
            if (cidMclTransferWorker != null)
            {
                cidMclTransferWorker.Stop();
            }
            if (bankSwitcherWorker != null)
            {
                bankSwitcherWorker.Stop();
            }
            if (pslTransferWorker != null)
            {
                pslTransferWorker.Stop();
            }
            if (disturbanceReaderWorker != null)
            {
                disturbanceReaderWorker.Stop();
            }
            if (eventsReaderWorker != null)
            {
                eventsReaderWorker.Stop();
            }
        }

        /// <summary>
        /// The schema is read from the executable's directory. Validation errors do not stop the
        /// reader; the handler keeps the first one, which is thrown only after deserialization and
        /// UpdateUnsetParameters. Warnings are only logged.
        /// </summary>
        static GlobalConfig DeserializeAndValidate(string configFile)
        {
            XmlSchemaSet schemas = new XmlSchemaSet();
            string runningPath = Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location);
            FileStream stream = File.OpenRead(Path.Combine(runningPath, "ZenleZaConfigSchema.xsd"));
            schemas.Add(XmlSchema.Read(stream, null));
            stream.Close();

            XmlReaderSettings settings = new XmlReaderSettings();
            settings.Schemas = schemas;
            settings.ValidationType = ValidationType.Schema;
            settings.ValidationFlags = System.Xml.Schema.XmlSchemaValidationFlags.ReportValidationWarnings | System.Xml.Schema.XmlSchemaValidationFlags.ProcessIdentityConstraints;
            settings.ValidationEventHandler += new ValidationEventHandler(SettingsValidationEventHandler);

            GlobalConfig config;

            using (var fs = new StreamReader(configFile))
            {
                using (var reader = XmlReader.Create(fs, settings))
                {
                    XmlSerializer mySerializer = new XmlSerializer(typeof(GlobalConfig));
                    config = (GlobalConfig)mySerializer.Deserialize(reader);
                }
            }

            config.UpdateUnsetParameters();

            // Removing a new delegate instance works because delegates compare equal by target and
            // method.
            settings.ValidationEventHandler -= new ValidationEventHandler(SettingsValidationEventHandler);

            if (schemaException != null)
            {
                throw schemaException;
            }

            return config;
        }

        /// <summary>
        /// Warnings are logged as info. For errors only the first exception is kept, and later ones
        /// are ignored.
        /// </summary>
        static void SettingsValidationEventHandler(object sender, ValidationEventArgs e)
        {
            if (e.Severity == XmlSeverityType.Warning)
            {
                Logger.Info(e.Message);
            }
            else
            {
                if (schemaException == null)
                {
                    schemaException = e.Exception;
                }
            }
        }

    }

    /// <summary>
    /// The static constructor registers the connectors once, before the first resolve.
    /// </summary>
    public static class TransferManagers
    {
        private static IUnityContainer container = new UnityContainer();

        static TransferManagers()
        {
            container.AddCourierTransferManagerConnector();
        }

        /// <summary>
        /// The device family is used as the registration name. An unregistered family makes Resolve
        /// throw, and DoWork's finally lets that exception pass on.
        /// </summary>
        public static ITransferManager GetTransferManager(string deviceFamily) => container.Resolve<ITransferManager>(deviceFamily);
    }

}
