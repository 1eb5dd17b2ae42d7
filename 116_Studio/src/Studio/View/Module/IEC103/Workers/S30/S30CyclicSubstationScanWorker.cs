/*
 * Repeatedly walks a fixed list of devices and pulls new SFD records from every station of each
 * device into the matching local station folder, until the operation is canceled.
 * PerformCyclicSubsScan drives the rounds. Each round waits the start interval, then calls
 * IterateDevice for each device, which tests the link (calling ModemConn.HangupActive first on
 * modem links), connects, and calls IterateStation for each station with a pause after each one.
 * IterateStation passes the folder's existing SFD files to the driver, which fills a list of new
 * files. It downloads each of them into a temp file with COMTRADE conversion and copies the
 * results under a name that does not clash with existing files. Progress and errors go to the
 * dialog's status text. Cancellation is polled between steps and once per second during every
 * wait, and a -1 return code carries it back up.
 */
using Melrovex.Globalization;
using Studio.Data.Facade;
using Studio.Data.Facade.Connection;
using Studio.Data.Facade.Workers.S30;
using Studio.Data.Library;
using Studio.Data.Library.Device.Connection;
using Studio.Data.Model;
using Studio.Data.Model.Configuration;
using Studio.Logger;
using Studio.View.Module.IEC103.Dialogs.CyclicSubstationScan;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using System.Threading;

namespace Studio.View.Module.IEC103.Workers.S30
{
    /// <summary>
    /// Worker used for cyclically scanning the stations of devices for new files
    /// </summary>
    class S30CyclicSubstationScanWorker : AbstractS30Worker
    {
        /// <summary>
        /// Devices are scanned in list order, and the same list is used again on every round.
        /// </summary>
        private List<DataDevice> mDevices;
        private CyclicSubstationScanDialog mDialog;
        /// <summary>
        /// Minutes waited before every round, the first one included; zero or a negative value
        /// starts the round without waiting.
        /// </summary>
        private int mMinsToStart;  
        /// <summary>
        /// Minutes waited after each station of a device, including the last one, before going on.
        /// </summary>
        private int mMinsBetweenTwoStations;        

        /// <summary>
        /// A constructor to the worker class, with a data facade and a list of 
        /// data devices
        /// </summary>
        /// <param name="facade">The target data facade</param>
        /// <param name="devices">A collection of devices that the worker will operate on</param>
        /// <param name="minsBetweenTwoStations">Minutes, that will elapse between two station reads</param>
        public S30CyclicSubstationScanWorker(IDataFacade facade, List<DataDevice> devices,
            int minsToStart, int minsBetweenTwoStations, CyclicSubstationScanDialog dialog) : base(null, facade)
        {
            // The base class gets no connection proxy; instead, IterateDevice looks up a proxy for
            // each device in DataFacade.Proxies.
            mDevices = devices;
            mMinsToStart = minsToStart;
            mMinsBetweenTwoStations = minsBetweenTwoStations;
            mDialog = dialog;           
        }

        #region "Protected methods"      
        /// <summary>
        /// A method that start the work of the worker
        /// </summary>
        protected override void OnDoWork(DoWorkEventArgs e)
        {
            base.OnDoWork(e);
            // This call returns only after cancellation has been observed, because the scan loop
            // has no other way out.
            Status = PerformCyclicSubsScan();
        }

        /// <summary>
        /// Sleeps in one-second steps so that a cancel is noticed within about a second. It returns
        /// false on cancel and true after the full wait. For example, mins = 5 gives 300 steps, and
        /// mins &lt;= 0 returns true at once.
        /// </summary>
        private bool WaitMinsWithCancelCheck(int mins)
        {
            for (int i = 0; i < mins * 60; i++)
            {
                System.Threading.Thread.Sleep(1000);
                if (Canceled == true)
                    return false;
            }
            return true;
        }
        /// <summary>
        /// The only result is Success, and the aborted text is shown every time the loop ends.
        /// </summary>
        private BackgroundOperationStatus PerformCyclicSubsScan()
        {
            mDialog.SetStatusText(string.Format("{0}...", LanguageResources.GetString("CyclicSubstationScan")));
            // The wait before each round uses the configured minutes-to-start value, so the first
            // scan starts only after that interval.
            do
            {
                mDialog.SetStatusText(string.Format("{0}: {1}.", LanguageResources.GetString("TimeToNewRunInMinutes"),
                    mMinsToStart));  
                if (!WaitMinsWithCancelCheck(mMinsToStart))
                    break;            
          
                // Return codes -2, -3 and -4 only move on to the next device. Only -1 leaves the
                // device loop, after which the while condition ends the scan.
                foreach (DataDevice device in mDevices)
                {
                    int result = IterateDevice(device);
                    if (result == -1) 
                        break;
               
                }
            } while (!Canceled);
            mDialog.SetStatusText(string.Format("{0}.", LanguageResources.GetString("OperationAborted")));
            return BackgroundOperationStatus.Success;
        }
        /// <summary>
        /// Return codes are 0 when done, -1 when canceled, -2 when the modem hangup or Connect
        /// failed, -3 when the link test failed, and -4 when an exception occurred while reading
        /// stations.
        /// </summary>
        private int IterateDevice(DataDevice device)
        {
            if (Canceled == true)
                return -1;

            mDialog.SetStatusText(string.Format("{0}.",
                string.Format(LanguageResources.GetString("EstablishingCommLinkTo"),
                device.Name)));

            // The proxy is selected by the default connection of the device's default port.
            IConnectionProxy connProxy = DataFacade.Proxies[device.DefaultPort.DefaultConnection] as IConnectionProxy;
            if (connProxy.IsModemConnection)
            {
                // On modem links HangupActive must return true before the link test; otherwise the
                // device is skipped with -2.
                if (RestrictedConnectionsManager.Instance.ModemConn.HangupActive() == false)
                {
                    mDialog.SetStatusText(string.Format("{0}: {1}.", connProxy.Name,
                        LanguageResources.GetString("UnableToEstablishConnection")));
                    return -2;
                }
            }
            // This return and the one above happen before the try, so the finally's Disconnect and
            // hangup do not run for them.
            bool connection = connProxy.Test();
            if (connection == false)
            {
                mDialog.SetStatusText(string.Format("{0}: {1}.", connProxy.Name,
                    LanguageResources.GetString("UnableToEstablishConnection")));
                return -3;
            }
            // Cancel is checked again after the link test, so no session is opened for a run that
            // was canceled meanwhile.
            if (Canceled == true)
                return -1;

            try
            {
                String errMsd;
                if (Connect(out errMsd) != 0)
                {
                    mDialog.SetStatusText(errMsd);
                    return -2;
                }
                // An empty station list leaves the device with only the Connect and the Disconnect
                // in the finally.
                IList<DataFileFolder> stations = GetStationsFromDevice(device);
                foreach (DataFileFolder station in stations)
                {
                    // IterateStation returns -1 only on cancel. Unreadable directories and
                    // per-file failures return 0, and the scan moves on.
                    int result = IterateStation(station);
                    if (result == -1)
                    {
                        // Breaking out makes this method return 0, but the next IterateDevice call
                        // or the while condition then sees Canceled and ends the scan.
                        break;
                    }
                    mDialog.SetStatusText(string.Format("{0}: {1}.", LanguageResources.GetString("TimeBetwee2StationScansInMinutes"),
                    mMinsBetweenTwoStations));
                    // Disconnect only happens after this pause, so the session stays open while
                    // waiting between stations.
                    if (!WaitMinsWithCancelCheck(mMinsBetweenTwoStations))
                        return -1;
                }
            }
            catch (Exception e)
            {
                // An exception aborts only the remaining stations of this device; the finally
                // still disconnects.
                EventLogger.Instance.WriteException(e);
                mDialog.SetStatusText(String.Format("{0}: {1}",
                    LanguageResources.GetString("Exception"), e.Message));
                return -4;
            }
            finally
            {
                // Runs on every exit from the try, including the Connect failure, the -1 returns
                // and exceptions. Modem links then get HangupActive again.
                Studio.Data.Driver.Iec103.S30.Iec103S30.Disconnect();
                if (connProxy.IsModemConnection)
                    RestrictedConnectionsManager.Instance.ModemConn.HangupActive();
            }
            return 0;
          
        }
        /// <summary>
        /// Returns -1 only when canceled. A failed directory read and per-file failures are
        /// reported to the dialog and still return 0.
        /// </summary>
        private int IterateStation(DataFileFolder station)
        {
            // These local SFD files are handed to the driver together with the station name, and
            // the driver fills newFiles.
            IList<S30FileInfo> sfdFilesInFolder = GetSfdFilesFromStation(station);
            IList<S30FileInfo> newFiles = new List<S30FileInfo>();
            if (Canceled == true)
                return -1;
            mDialog.SetStatusText(string.Format("{0}: {1}.", LanguageResources.GetString("Station"), station.Name));

            int ret = Studio.Data.Driver.Iec103.S30.Iec103S30.RetrieveStationNewSFDFiles(station.Name, sfdFilesInFolder, newFiles);
            if (ret != 0)
            {
                mDialog.SetStatusText(string.Format(LanguageResources.GetString("UnableToReadDir"), station.Name));
                // A non-zero driver result skips this station; returning 0 lets the device loop go
                // on.
                return 0;
            }
            foreach (S30FileInfo file in newFiles)
            {
                string serverFileName = file.Name;
                string fileDate = file.Date;
                string fileTime = file.Time;
                string currentFile = Path.Combine(FileUtilities.GetFullPath(station), serverFileName);
                // A server name that resolves outside the station folder, such as one containing
                // '..\', is skipped with a read-error message.
                if (!IsPathInsideFolder(FileUtilities.GetFullPath(station), currentFile))
                {
                    mDialog.SetStatusText(String.Format(
                        LanguageResources.GetString("UnableToReadFile"), serverFileName));
                    continue;
                }
                // A new name is chosen when the name, any of its .cfg, .dat or .hdr siblings, or a
                // studio entry already exists, so earlier records and their parts are not
                // overwritten.
                if (File.Exists(currentFile) == true ||
                    File.Exists(Path.ChangeExtension(currentFile, ".cfg")) == true ||
                    File.Exists(Path.ChangeExtension(currentFile, ".dat")) == true ||
                    File.Exists(Path.ChangeExtension(currentFile, ".hdr")) == true ||
                    IsFileProxyInStudioElement(station, currentFile))
                {
                    // The original extension is passed without its dot, and anyExt is true. For
                    // example, if rec.sfd clashes, the result is rec.000.sfd, provided no
                    // rec.000.* file exists.
                    currentFile = GetUniqueFileName(
                        FileUtilities.GetFullPath(station),
                        Path.GetFileNameWithoutExtension(serverFileName),
                        Path.GetExtension(serverFileName).Substring(1),
                        true, station);
                }
                // The server-side path is built from the station name and the file's server name.
                string serverSfdFile = string.Format("/ils/tmp/tra/{0}/{1}", station.Name, serverFileName);
                // GetTempFileName creates an empty file on disk. The converted parts are then
                // looked for next to it, with the same base name.
                string tempFile = Path.GetTempFileName();

                // From here on, every exit deletes the temp file and its siblings first.
                if (Canceled == true)
                {
                    DeleteTempFiles(tempFile);
                    return -1;
                }

                string errMsg;
                // Conversion is always requested here; a failed extract skips only this file.
                if (ExtractFile(serverSfdFile, tempFile, true, fileDate, fileTime, out errMsg) != 0)
                {
                    mDialog.SetStatusText(errMsg);
                    mDialog.SetStatusText(String.Format(
                        LanguageResources.GetString("UnableToReadFile"), serverSfdFile));
                    DeleteTempFiles(tempFile);
                    continue;
                }

                if (Canceled == true)
                {
                    DeleteTempFiles(tempFile);
                    return -1;
                }

                string source = tempFile;
                // All local names share currentFile's base name, so rec.000.sfd is accompanied by
                // rec.000.cfg, rec.000.dat and rec.000.hdr.
                string comtradeNameSfd = Path.ChangeExtension(currentFile, ".sfd");
                string tempCfgFile = Path.ChangeExtension(tempFile, ".cfg");
                string comtradeNameCfg = Path.ChangeExtension(currentFile, ".cfg");
                string tempDatFile = Path.ChangeExtension(tempFile, ".dat");
                string comtradeNameDat = Path.ChangeExtension(currentFile, ".dat");
                string tempHdrFile = Path.ChangeExtension(tempFile, ".hdr");
                string comtradeNameHdr = Path.ChangeExtension(currentFile, ".hdr");

                if (File.Exists(source))
                {
                    if (FileUtilities.FileCopyEx(source, comtradeNameSfd, out errMsg))
                    {
                        S30FileCreateEntry(comtradeNameSfd, serverFileName, fileDate, fileTime, station);

                    }
                    else {
                        mDialog.SetStatusText(errMsg);
                    }
                }
                // Each part is copied only if the extraction produced it; a missing part is
                // skipped without a message.
                if (File.Exists(tempCfgFile))
                {
                    if (FileUtilities.FileCopyEx(tempCfgFile, comtradeNameCfg, out errMsg))
                    {
                        S30FileCreateEntry(comtradeNameCfg, serverFileName, fileDate, fileTime, station);
                    }
                    else {
                        mDialog.SetStatusText(errMsg);
                    }
                }               

                // The .dat and .hdr copies are written to disk without S30FileCreateEntry, unlike
                // the .sfd and .cfg copies above.
                if (File.Exists(tempDatFile))
                {
                    if (!FileUtilities.FileCopyEx(tempDatFile, comtradeNameDat, out errMsg))
                        mDialog.SetStatusText(errMsg);
                }
            
                if (File.Exists(tempHdrFile))
                    if (!FileUtilities.FileCopyEx(tempHdrFile, comtradeNameHdr, out errMsg))
                        mDialog.SetStatusText(errMsg);
                DeleteTempFiles(tempFile);
            }
            // Success is reported once the file loop ends, even if some files failed on the way.
            mDialog.SetStatusText(String.Format(
                LanguageResources.GetString("StationReadOutSuccessful"), station.Name));
            return 0;
        }
        /// <summary>
        /// Method for generating a new file name in the given directory.
        /// Format is NNN.EXT, or NAME.NNN.EXT when a name is given, where NNN is a running number.
        /// </summary>
        private string GetUniqueFileName(string directoryName, string fileName, string fileExtension, bool anyExt,
            DataFileFolder station)
        {
            string file = string.Empty;
            string filepath = string.Empty;
            bool noFilenameBase = string.IsNullOrEmpty(fileName);
            int refCnt = 0;
            string _fileExtension = fileExtension;
            if (string.IsNullOrEmpty(_fileExtension))
            {
                _fileExtension = string.Empty;
            }
            bool exists = false;
            List<string> filesList = null;
            // With anyExt, the base names of all files in the directory are collected once, so a
            // candidate is also rejected when a file such as rec.000.cfg exists.
            if (anyExt)
            {
                filesList = new List<string>();
                string[] files = Directory.GetFiles(directoryName);
                foreach (string s in files)
                {
                    filesList.Add(Path.GetFileNameWithoutExtension(s));
                }
            }
            // The counter starts at 0 and increases until a candidate passes every check. {0:D3}
            // pads it to three digits, so 7 becomes 007, and the number just gets wider past 999.
            do
            {
                if (noFilenameBase)
                {
                    file = string.Format("{0:D3}.{1}", refCnt++, _fileExtension);
                }
                else
                {
                    file = string.Format("{0}.{1:D3}.{2}", fileName, refCnt++, _fileExtension);
                }
                filepath = Path.Combine(directoryName, file);
                exists = File.Exists(filepath);
                // A studio entry for the path counts as taken even when no file exists on disk.
                exists = exists || IsFileProxyInStudioElement(station, filepath);
                if (exists == false && anyExt == true)
                {
                    exists = filesList.Contains(Path.GetFileNameWithoutExtension(file));
                }
            } while (exists == true);
            return filepath;
        }

        /// <summary>
        /// Removes the temp file and its .cfg, .dat and .hdr siblings; S30ExtractFilesWorker uses
        /// it too. IOException and UnauthorizedAccessException are swallowed, so a locked or
        /// protected leftover does not abort the caller.
        /// </summary>
        internal static void DeleteTempFiles(string tempFile)
        {
            foreach (string f in new string[] { tempFile, Path.ChangeExtension(tempFile, ".cfg"),
                Path.ChangeExtension(tempFile, ".dat"), Path.ChangeExtension(tempFile, ".hdr") })
            {
                try { File.Delete(f); }
                catch (IOException) { }
                catch (UnauthorizedAccessException) { }
            }
        }

        /// <summary>
        /// Compares normalized full paths case-insensitively. The trailing separator added to the
        /// base stops C:\st from matching C:\st2\x, and an empty folder means the current
        /// directory.
        /// </summary>
        private static bool IsPathInsideFolder(string folder, string path)
        {
            string baseFull = Path.GetFullPath(string.IsNullOrEmpty(folder) ? "." : folder);
            baseFull = baseFull.TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar) + Path.DirectorySeparatorChar;
            string full = Path.GetFullPath(path);
            return full.StartsWith(baseFull, StringComparison.OrdinalIgnoreCase);
        }

        #endregion
    }
}
