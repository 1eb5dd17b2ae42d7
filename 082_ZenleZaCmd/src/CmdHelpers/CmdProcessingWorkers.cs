/*
 * Runs one transfer job against every device listed in a configuration. DoWork is the thread entry
 * point: it clears the per-device fields, lets the subclass check and keep its input through Init,
 * then walks the device configs in order. For each device it gets a manager for the device family,
 * initialises it with folders, connection data and credentials, opens and tests the connection,
 * and calls the subclass's Process with the manager and tested device data left in protected
 * fields. The manager's progress events drive one console progress bar shared by all workers. Stop
 * sets a flag that is checked before each device. CellReaderConfig turns parameters into hex cell
 * identifiers, and CmdCellReaderWorker passes them to the manager's cell extraction.
 */
using ZenleZa.Data;
using ZenleZa.Transfer.Common;
using ZenleZa.Transfer.Common.Interface;
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Reflection;
using System.Text.RegularExpressions;

namespace ZenleZa.Cmd.CmdHelpers
{
    public abstract class CmdAbstractTransferWorker
    {
        /// <summary>
        /// Static, so all worker instances share one bar; it is created on the first progress event
        /// of a transfer and dropped when that transfer ends.
        /// </summary>
        static CmdProgressBar progressBar;

        /// <summary>
        /// Volatile because Stop is called from the console cancel handler on another thread while
        /// DoWork is looping.
        /// </summary>
        private volatile bool stopProcessing;

        protected ITransferManager manager;
        protected TransferDeviceData transferDevice;
        protected DeviceConfig deviceConfig;

        protected abstract bool Init(object input);
        protected abstract bool Process();

        protected abstract GlobalConfig Config();
        /// <summary>
        /// Meant as a thread start, with input being the subclass's config object. A false result
        /// or exception from Process is only logged, and the loop goes on to the next device.
        /// Exceptions from GetTransferManager, manager Init, OpenConnection or TestConnection leave
        /// DoWork once the manager has been disposed.
        /// </summary>
        public void DoWork(object input)
        {
            manager = null;
            transferDevice = null;
            deviceConfig = null;

            if (input == null)
            {
                Logger.Error("No configuration object to process.");
                Trace.WriteLine(string.Format("{0}: No configuration to process", Assembly.GetExecutingAssembly().GetName().Name));
                return;
            }

            if (!Init(input))
            {
                return;
            }

            // Devices are handled one at a time in list order, each with its own manager.
            for (int i = 0; i < Config().DeviceConfigs.Count; i++)
            {
                deviceConfig = Config().DeviceConfigs[i];

                // Checked only before a device starts, so a device already being processed runs to
                // the end before the stop takes effect.
                if (stopProcessing)
                {
                    Logger.Info("Operation stopped.");
                    return;
                }

                Logger.Info($"Start of processing '{deviceConfig.DeviceName}'...");
                // Cleared before the try so that, if GetTransferManager throws, the finally block
                // does not dispose the previous device's manager a second time.
                manager = null;
                try
                {
                    manager = TransferManagers.GetTransferManager(deviceConfig.DeviceFamily);

                    manager.Init(Config().DataModelsFolderPath, Config().LogFolderPath, deviceConfig.DeviceName,
                        deviceConfig.Conn.ToDataObject(),
                        deviceConfig.Auth.Username,
                        deviceConfig.Auth.Password);

                    Logger.Info($"Opening connection to '{deviceConfig.DeviceName}'...");
                    if (manager.OpenConnection())
                    {
                        Logger.Info("Testing connection...");

                        (bool, TransferDeviceData) result = manager.TestConnection();
                        transferDevice = result.Item2; //need to pass it to processing

                        if (result.Item1 == true)
                        {
                            // Subscribed only for the duration of Process. Because the catch below
                            // swallows exceptions, the unsubscribe always runs, and a later
                            // device's manager does not reach this handler through an old
                            // subscription.
                            manager.TransferProgressChanged += Manager_TransferProgressChanged;
                            try
                            {
                                if(Process() == false)
                                    // throw will be logged anyway
                                    Logger.LogOperationFailed();
                            }
                            catch (Exception ex)
                            {
                                Logger.Error(ex.Message);
                            }
                            manager.TransferProgressChanged -= Manager_TransferProgressChanged;
                        }
                        else
                            Logger.LogOperationFailed();

                        // After a successful open, the connection is ended and the session logged
                        // off whatever the test or Process result was.
                        manager.EndConnection();

                        manager.LogOff();
                    }
                    else
                        Logger.LogOperationFailed();

                    Logger.Info($"End of processing '{deviceConfig.DeviceName}'.");
                }
                finally
                {
                    if (manager != null)
                        manager.Dispose();
                }
            }

        }

        /// <summary>
        /// Example: events (0,10), (5,10), (10,10) create a bar with maximum 10, advance it, then
        /// drop it at 10. The next transfer then gets a new bar with its own maximum. A current
        /// value of -1 also ends the bar.
        /// </summary>
        private void Manager_TransferProgressChanged(int currentProgress, int maxProgress)
        {
            if (progressBar == null)
            {
                progressBar = new CmdProgressBar(maxProgress);
            }

            progressBar.ChangeProgress(currentProgress);

            if (currentProgress == maxProgress || currentProgress == -1)
            {
                progressBar = null;
            }
        }

        public void Stop()
        {
            stopProcessing = true;
        }
    }

    public class CellReaderConfig : GlobalConfig
    {
        public bool continueOnMissingCell;

        /// <summary>
        /// Returns true and adds nothing for a blank string. It returns true and adds a cell when
        /// the text contains a bracketed hex value, and false otherwise. Example: "  [1A2b] " adds
        /// a cell built from "1A2b". The match is not anchored, so "x[12]y" also yields "12".
        /// </summary>
        bool ExtractCell(string cell)
        {
            cell = cell.Trim();

            if (cell.Length < 1)
            {
                return true;
            }

            Regex cellRegex = new Regex(@"\s*\[\s*([0-9a-fA-F]+)\s*\]\s*");
            var match = cellRegex.Match(cell);
            var groups = match.Groups;

            // Text that does not match the pattern is not a cell and is rejected here.
            if (!match.Success)
            {
                return false;
            }

            cells.Add(new ACourierSettingCell(groups[1].Value));
            return true;
        }

        public List<ACourierSettingCell> cells = new List<ACourierSettingCell>();

        /// <summary>
        /// Each parameter is either a cell or the path of a file. The file must hold one cell or
        /// blank line per line, or the constructor throws. The output directory is created before
        /// any cells are read.
        /// </summary>
        public CellReaderConfig(GlobalConfig toCopy, List<string> paramList, string path, bool continueOnMissingCell) : base(toCopy)
        {
            cells.Clear();

            outputFilePath = Path.GetFullPath(path);
            this.continueOnMissingCell = continueOnMissingCell;

            string dirName = Path.GetDirectoryName(outputFilePath);
            if (!Directory.Exists(dirName))
            {
                Directory.CreateDirectory(dirName);
            }

            foreach (string param in paramList)
            {
                if (!ExtractCell(param))
                {
                    Utils.CheckIfFileExists(param);

                    using (StreamReader sr = new StreamReader(param))
                    {
                        string cells;

                        while ((cells = sr.ReadLine()) != null)
                        {
                            if (!ExtractCell(cells))
                            {
                                throw new Exception($"Invalid file format '{param}'.");
                            }
                        }
                    }
                }
            }
        }

        public string outputFilePath;
    }

    /// <summary>
    /// Init accepts only a CellReaderConfig. Process extracts the configured cells from the current
    /// device into the output file.
    /// </summary>
    class CmdCellReaderWorker : CmdAbstractTransferWorker
    {
        CellReaderConfig config;

        protected override GlobalConfig Config()
        {
            return config;
        }

        protected override bool Init(object input)
        {
            config = input as CellReaderConfig;
            if (config == null)
            {
                Logger.Error("Unexpected configuration object.");
                // input is non-null here because DoWork returns early on null.
                Trace.WriteLine(string.Format("{0}: Unexpected configuration. Passed config is '{1}'.",
                    Assembly.GetExecutingAssembly().GetName().Name, input.ToString()));
                return false;
            }

            return true;
        }

        protected override bool Process()
        {
            return manager.ExtractCells(transferDevice, config.cells, config.outputFilePath, config.PreferredDataModelLanguage, config.continueOnMissingCell);
        }
    }

}
