/*
 * Declares the contract for a disposable transfer manager: Init takes paths, a device name, a
 * DataConnection and credentials, and the remaining members cover connection control and
 * operations on settings, cells, files, PSL data, disturbances and events. Most operations take a
 * TransferDeviceData as their first argument. TestConnection returns a value of that type
 * alongside its flag. Progress is reported through an event, not through return values.
 */
using ZenleZa.Transfer.Common.Interface;
using Studio.Data.Model.Configuration;
using System;
using System.Collections.Generic;
using Studio.Data.Driver;

namespace ZenleZa.Transfer.Common.Interface
{
    /// <summary>
    /// Because this interface extends IDisposable, callers can hold an implementation in a using
    /// block.
    /// </summary>
    public interface ITransferManager : IDisposable
    {
        /// <summary>
        /// Subscribers receive a current and a maximum value, as declared by the ProgressChanged
        /// delegate.
        /// </summary>
        event ProgressChanged TransferProgressChanged;

        bool Init(string pathToDM, string pathToLogs, string devName, DataConnection conn, string username, string password);

        bool OpenConnection();
        (bool Connected, TransferDeviceData DeviceInfo) TestConnection();

        bool DownloadSettings(TransferDeviceData device, string pathToFile, string lang);
        bool SendSettings(TransferDeviceData device, string pathToFile, bool ignoreProtocolBit, string lang);
        bool ExtractCells(TransferDeviceData device, List<ACourierSettingCell> cells, string pathToCsvFile, string lang, bool continueOnError);
        bool SendCells(TransferDeviceData device, List<ACourierSettingCell> cells, string lang, bool continueOnError);

        bool SendFile(TransferDeviceData device, string pathToFile, FileType fileType, int tryCount);
        bool ExtractFile(TransferDeviceData device, string pathToFile, FileType fileType, bool activeBank);

        bool SendPSL(TransferDeviceData device, string pathToFile, int group, int crcType);
        bool ExtractPSL(TransferDeviceData device, string pathToFile, int group, int crcType);

        bool ExtractDisturbance(TransferDeviceData device, string directoryPath, string comtradeFormat, string disturbances);
        /// <summary>
        /// The records come back through the out list, separate from the bool return.
        /// </summary>
        bool GetDisturbanceRecords(TransferDeviceData device, out List<IDisturbance> disturbanceList);

        bool ExtractEvents(TransferDeviceData device, string pathToFile, int eventNum);
        /// <summary>
        /// This overload takes a date range where the other takes an int eventNum.
        /// </summary>
        bool ExtractEvents(TransferDeviceData device, string pathToFile, DateTime dateFrom, DateTime dateTo);

        bool SwitchBanks(TransferDeviceData device);
        bool EndConnection();
        bool LogOff();
        string GetSupportedDeviceFamily();
    }
}
