/*
 * Reads the global station list from the server and turns it into tree nodes for the UI.
 * GetStationsNodes tests the link, connects, retrieves and then parses the directory structure
 * file. It builds one node per station from the driver's indexed getters. Every failing step
 * returns Error with a message, and Disconnect runs in the finally.
 */
using Melrovex.Globalization;
using Studio.Data.Facade;
using Studio.Data.Facade.Connection;
using Studio.Data.Facade.Workers.S30;
using Studio.Data.Library.Device.Connection;
using Studio.Logger;
using System;
using System.ComponentModel;
using System.Windows.Forms;

namespace Studio.View.Module.IEC103.Workers.S30
{
    /// <summary>
    /// Worker used for retrieving all station in global station structure file
    /// </summary>
    class S30GetStationsStructWorker : AbstractS30Worker
    {
        /// <summary>
        /// Stays null until parsing succeeds; after an exception in the loop, the entries not yet
        /// built remain null.
        /// </summary>
        private TreeNode[] nodes;
        /// <summary>
        /// The getter for the StationNodes property
        /// </summary>
        public TreeNode[] StationsNodes
        {
            get { return nodes; }
        }
        /// <summary>
        /// A constructor to the worker class, with a data facade that the worker
        /// will manipulate
        /// </summary>
        /// <param name="facade">The target data facade</param>
        /// <param name="connProxy">The connection proxy for the download process</param>
        public S30GetStationsStructWorker(IDataFacade facade, IConnectionProxy connProxy)
            : base(connProxy, facade)
        {
        }

        #region "Protected methods"

        /// <summary>
        /// A method that start the work of the worker
        /// </summary>
        protected override void OnDoWork(DoWorkEventArgs e)
        {
            base.OnDoWork(e);
            Status = GetStationsNodes();
        }
        #endregion

        #region "Private methods"
        /// <summary>
        /// The work of the worker
        /// </summary>
        private BackgroundOperationStatus GetStationsNodes()
        {
            try
            {
                if (TestConnection() == false)
                {
                    LogTestConnection(ConnectionProxy, false);
                    StatusErrorId = "ConnectionFail";
                    return BackgroundOperationStatus.Error;
                }
                // ResetCancel is called on the proxy only after the link test has passed.
                ConnectionProxy.ResetCancel();

                if (Canceled == true)
                    return BackgroundOperationStatus.Error;

                ChangeMessage(String.Format("{0}...",
                    LanguageResources.GetString("RetrievingDirectoryInformation")));
                string errMsg;
                if (Connect(out errMsg) != 0)
                {
                    ChangeMessage(errMsg);
                    return BackgroundOperationStatus.Error;
                }

                if (Canceled == true)
                    return BackgroundOperationStatus.Error;
                // The structure file must be retrieved before it is parsed; station data is read
                // only after both steps succeed.
                if (RetrieveDirStructFile(out errMsg) != 0)
                {
                    ChangeMessage(String.Format("{0}.", errMsg));
                    return BackgroundOperationStatus.Error;
                }

                if (Canceled == true)
                    return BackgroundOperationStatus.Error;
                if (ParseStationsFromDirStructFile(out errMsg) != 0)
                {
                    ChangeMessage(String.Format("{0}.", errMsg));
                    return BackgroundOperationStatus.Error;
                }
                int stationsCount = Studio.Data.Driver.Iec103.S30.Iec103S30.GetStationsCount();

                // The array is sized from the driver's count, so a count of zero gives an empty
                // array and Success.
                nodes = new TreeNode[stationsCount];
                for (int i = 0; i < stationsCount; i++)
                {
                    string stationName = Studio.Data.Driver.Iec103.S30.Iec103S30.GetStationName(i);
                    string stationFeldName = Studio.Data.Driver.Iec103.S30.Iec103S30.GetStationFeldName(i);
                    // For example, station ST1 with GetStationFeldName value F2 shows as "ST1
                    // (F2)", has Name ST1 and carries "/ST1" in Tag.
                    TreeNode item = new TreeNode(String.Format("{0} ({1})", stationName, stationFeldName));
                    item.Name = stationName;
                    item.Tag = "/" + stationName;
                    item.ImageKey = "S30Folder";
                    item.SelectedImageKey = "S30Folder";
                    nodes[i] = item;
                }
            }
            catch (Exception ex)
            {
                EventLogger.Instance.WriteException(ex);
                ChangeMessage(String.Format("{0}: {1}",
                    LanguageResources.GetString("Exception"), ex.Message));
                ChangeMessage(LanguageResources.GetString("OperationFail"));
                return BackgroundOperationStatus.Error;
            }
            finally
            {
                Studio.Data.Driver.Iec103.S30.Iec103S30.Disconnect();
            }

            ChangeMessage(LanguageResources.GetString("OperationSuccess"));
            return BackgroundOperationStatus.Success;
        }
        #endregion
    }
}
