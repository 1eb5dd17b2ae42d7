/*
 * Base class for device transfer managers: Init records the paths, device name, credentials and
 * connection, and every transfer operation is a virtual stub that reports failure until a subclass
 * overrides it. Subclasses build their connection through GetMatchingProxyFactory, which picks a
 * factory from a list shared by all instances. They report progress through
 * OnTransferProgressChanged, which raises TransferProgressChanged.
 */
using Studio.Data.Driver;
using Studio.Data.Driver.Command;
using Studio.Data.Library;
using Studio.Data.Library.Device.Connection;
using Studio.Data.Model;
using Studio.Data.Model.Configuration;
using ZenleZa.Transfer.Common.Interface;
using System;
using System.Collections.Generic;
using System.Linq;

namespace ZenleZa.Transfer.Common
{
    public abstract class AbstractTransferManager : ITransferManager, IDisposable
    {
        #region Members

        /// <summary>
        /// Static, so one list serves every instance and every subclass; it must hold a list before
        /// GetMatchingProxyFactory runs, since LINQ Where on a null source throws.
        /// </summary>
        protected static List<AbstractConnectionProxyFactory> proxiesList;
        protected IConnectionProxy connProxy;
        protected DataConnection connData;
        protected DataDeviceCommandControlBase deviceProps;

        protected string pathToDM;
        protected string pathToLogs;
        protected string devName;
        protected string username;
        protected string password;

        #endregion

        #region Interface implementation

        public abstract string GetSupportedDeviceFamily();

        public event ProgressChanged TransferProgressChanged;

        /// <summary>
        /// Writes the credentials into the caller's DataConnection object as well as into fields,
        /// so whoever holds that object sees the new Username and Password. Performs no checks and
        /// always returns true.
        /// </summary>
        public virtual bool Init(string pathToDM, string pathToLogs, string devName, DataConnection connData, string username, string password)
        {
            this.connData = connData;
            this.connData.Username = username;
            this.connData.Password = password;
            this.pathToDM = pathToDM;
            this.pathToLogs = pathToLogs;
            this.devName = devName;

            this.username = username;
            this.password = password;

            return true;
        }

        /// <summary>
        /// This and the operations below return false (or null results) so a subclass that doesn't
        /// override one reports failure instead of throwing.
        /// </summary>
        public virtual bool OpenConnection()
        {
            return false;
        }

        public virtual (bool, TransferDeviceData) TestConnection()
        {
            return (false, null);
        }

        public virtual bool DownloadSettings(TransferDeviceData device, string destPath, string lang)
        {
            return false;
        }

        public virtual bool SendSettings(TransferDeviceData device, string pathToFile, bool ignoreProtocolBit, string lang)
        {
            return false;
        }

        public virtual bool ExtractCells(TransferDeviceData device, List<ACourierSettingCell> cells, string pathToCsvFile, string lang, bool ignoreNotExistingCells)
        {
            return false;
        }

        public virtual bool SendCells(TransferDeviceData device, List<ACourierSettingCell> cells, string lang, bool ignoreNotExistingCells)
        {
            return false;
        }

        public virtual bool SendFile(TransferDeviceData device, string pathToFile, FileType fileType, int tryCount)
        {
            return false;
        }

        public virtual bool ExtractFile(TransferDeviceData device, string pathToFile, FileType fileType, bool activeBank)
        {
            return false;
        }

        public virtual bool SendPSL(TransferDeviceData device, string pathToFile, int group, int crcType)
        {
            return false;
        }

        public virtual bool ExtractPSL(TransferDeviceData device, string pathToFile, int group, int crcType)
        {
            return false;
        }
        public virtual bool ExtractDisturbance(TransferDeviceData device, string directoryPath, string comtradeFormat, string disturbances)
        {
            return false;
        }

        /// <summary>
        /// The out parameter is set to null so callers must check the return value before using the
        /// list.
        /// </summary>
        public virtual bool GetDisturbanceRecords(TransferDeviceData device, out List<IDisturbance> disturbanceList)
        {
            disturbanceList = null;
            return false;
        }

        public virtual bool ExtractEvents(TransferDeviceData device, string pathToFile, int eventNum)
        {
            return false;
        }

        /// <summary>
        /// Date-range variant of the count-based ExtractEvents above; both default to false.
        /// </summary>
        public virtual bool ExtractEvents(TransferDeviceData device, string pathToFile, DateTime dateFrom, DateTime dateTo)
        {
            return false;
        }

        public virtual bool SwitchBanks(TransferDeviceData device)
        {
            return false;
        }

        public virtual bool EndConnection()
        {
            return false;
        }

        public virtual bool LogOff()
        {
            return false;
        }

        #endregion

        #region Protected common methods

        /// <summary>
        /// Returns a proxy only when exactly one factory's SupportedType equals connection.TypeId;
        /// with zero matches, or two factories sharing a type, it returns null.
        /// </summary>
        protected IConnectionProxy GetMatchingProxyFactory(DataConnection connection)
        {
            IEnumerable<AbstractConnectionProxyFactory> matchingProxies = proxiesList.Where(x => x.SupportedType.Equals(connection.TypeId));

            if (matchingProxies.Count() == 1)
            {
                // The 'as' cast yields null, not an exception, if the factory's product doesn't
                // implement IConnectionProxy.
                return matchingProxies.Single().Create(connection) as IConnectionProxy;
            }

            return null;
        }

        #endregion

        #region IDisposable Support
        /// <summary>
        /// Empty hook; subclasses put their cleanup here, and the public Dispose below calls it
        /// with true.
        /// </summary>
        protected virtual void Dispose(bool disposing)
        {
        }
        // This code added to correctly implement the disposable pattern.
        public void Dispose()
        {
            // Do not change this code. Put clean-up code in Dispose(bool disposing) above.
            Dispose(true);
            // Stops the garbage collector from also finalizing the object after explicit disposal.
            GC.SuppressFinalize(this);
        }
        #endregion

        protected virtual void OnTransferProgressChanged(int currentProgress, int maxProgress)
        {
            // The null-conditional call means nothing happens when no handler is subscribed.
            TransferProgressChanged?.Invoke(currentProgress, maxProgress);
        }
    }
}
