/*
 * Lists the files of one server directory into a DataTable of name, date and time, applying the
 * name filter, date filter and disturbance-record flag. GetFilesList tests the link, connects,
 * retrieves and parses the files structure file, then reads each entry by index through the
 * driver's static getters. Any failing step returns Error, and the driver is disconnected in the
 * finally. Dates are parsed against a fixed set of layouts; an entry whose date matches none of
 * them is left out and downgrades the result to SuccessWithWarning.
 */
using System;
using System.ComponentModel;
using Melrovex.Globalization;
using Studio.Data.Facade;
using Studio.Data.Facade.Connection;
using Studio.Data.Facade.Workers.S30;
using Studio.Data.Library;
using Studio.Data.Library.Device.Connection;
using Studio.Logger;
using System.Data;

namespace Studio.View.Module.IEC103.Workers.S30
{
    /// <summary>
    /// Worker used for checking directory for files
    /// </summary>
    class S30GetFilesListWorker : AbstractS30Worker
    {
        /// <summary>
        /// There are 32 layouts: day-first and month-first, with '.', '/', '-' or space as
        /// separator, one- or two-digit day and month, and a four-digit year. ParseExact tries them
        /// in order, so an ambiguous date reads day-first: 03.04.2024 is 3 April, while 12.25.2024
        /// fails the day-first forms and becomes 25 December.
        /// </summary>
        string[] EXPECTED_DATE_FORMATS = {
                "d.M.yyyy", "d.MM.yyyy", "dd.M.yyyy", "dd.MM.yyyy",
                "M.d.yyyy", "MM.d.yyyy", "M.dd.yyyy", "MM.dd.yyyy",
                "d/M/yyyy", "d/MM/yyyy", "dd/M/yyyy", "dd/MM/yyyy",
                "M/d/yyyy", "MM/d/yyyy", "M/dd/yyyy", "MM/dd/yyyy",
                "d-M-yyyy", "d-MM-yyyy", "dd-M-yyyy", "dd-MM-yyyy",
                "M-d-yyyy", "MM-d-yyyy", "M-dd-yyyy", "MM-dd-yyyy",
                "d M yyyy", "d MM yyyy", "dd M yyyy", "dd MM yyyy",
                "M d yyyy", "MM d yyyy", "M dd yyyy", "MM dd yyyy",
        };

        /// <summary>
        /// Stays null until GetFilesList gets past the link test and the first cancel check.
        /// </summary>
        private DataTable filesList;
        private string currentPath;
        private string filterName;
        private string filterDate;
        private bool onlyDisturbanceRecords;
        /// <summary>
        /// The getter for the filesList property
        /// </summary>
        public DataTable FilesList
        {
            get { return filesList; }
        }

        /// <summary>
        /// A constructor to the worker class, with a data facade and a server
        /// directory whose files will be listed.
        /// </summary>
        /// <param name="facade">The target data facade</param>
        /// <param name="connProxy">The connection proxy for the download process</param>
        /// <param name="currentPath">The server directory</param>
        /// <param name="filterName">The name filter that needs to be applied on files</param>
        public S30GetFilesListWorker(IDataFacade facade, IConnectionProxy connProxy, string currentPath, string filterName, string filterDate, bool onlyDisturbanceRecords)
            : base(connProxy, facade)
        {
            this.currentPath = FileUtilities.AppendSlashIfMissing(currentPath);
            this.filterName = filterName;
            this.filterDate = filterDate;
            this.onlyDisturbanceRecords = onlyDisturbanceRecords;
        }

        #region "Protected methods"
        /// <summary>
        /// A method that start the work of the worker
        /// </summary>
        protected override void OnDoWork(DoWorkEventArgs e)
        {
            base.OnDoWork(e);
            Status = GetFilesList();
        }
        #endregion

        #region "Private methods"
        /// <summary>
        /// The work of the worker
        /// </summary>
        private BackgroundOperationStatus GetFilesList()
        {
            string errMsg;
            BackgroundOperationStatus result = BackgroundOperationStatus.Success;
            try
            {
                if (TestConnection() == false)
                {
                    LogTestConnection(ConnectionProxy, false);
                    StatusErrorId = "ConnectionFail";
                    return BackgroundOperationStatus.Error;
                }
                ConnectionProxy.ResetCancel();

                if (Canceled == true)
                    return BackgroundOperationStatus.Error;

                // Three untyped columns in the order FileName, Date, Time; rows are added by
                // position.
                filesList = new DataTable();
                filesList.Columns.Add("FileName");
                filesList.Columns.Add("Date");
                filesList.Columns.Add("Time");
                ChangeMessage(String.Format("{0}...",
                    LanguageResources.GetString("RetrievingDirectoryInformation")));

                if (Connect(out errMsg) != 0)
                {
                    ChangeMessage(errMsg);
                    return BackgroundOperationStatus.Error;
                }

                if (Canceled == true)
                    return BackgroundOperationStatus.Error;
                // The filters are sent along with the path, and onlyDisturbanceRecords is passed
                // again to the parse step.
                if (RetrieveFilesStructFile(currentPath, filterName, filterDate, onlyDisturbanceRecords, out errMsg) != 0)
                {
                    ChangeMessage(String.Format("{0}.", errMsg));
                    return BackgroundOperationStatus.Error;
                }

                if (Canceled == true)
                    return BackgroundOperationStatus.Error;
                ChangeMessage(String.Format("{0}...",
                    LanguageResources.GetString("ParsingFilesFromDataStructFile")));
                if (ParseFilesFromDataStructFile(onlyDisturbanceRecords, out errMsg) != 0)
                {
                    ChangeMessage(String.Format("{0}.", errMsg));
                    return BackgroundOperationStatus.Error;
                }

                ChangeMessage(String.Format("{0}...",
                    LanguageResources.GetString("GettingFilesCount")));
                // The count and the per-index getters are read only after the parse step has
                // succeeded.
                int filesCount = Studio.Data.Driver.Iec103.S30.Iec103S30.GetFilesCount();

                ChangeMessage(String.Format("{0}...",
                    LanguageResources.GetString("GettingFilesData")));
                for (int i = 0; i < filesCount; i++)
                {
                    string fileName = Studio.Data.Driver.Iec103.S30.Iec103S30.GetFileName(i);
                    string fileDate = Studio.Data.Driver.Iec103.S30.Iec103S30.GetFileDate(i);
                    
                    try
                    {
                        // A row is added only if its date parses; its time is read from the driver
                        // inside the same try.
                        filesList.Rows.Add(new object[] {
                            fileName,
                            DateTime.ParseExact(fileDate, EXPECTED_DATE_FORMATS, System.Globalization.CultureInfo.InvariantCulture, System.Globalization.DateTimeStyles.None),
                            Studio.Data.Driver.Iec103.S30.Iec103S30.GetFileTime(i)
                        });
                    }
                    catch (FormatException)
                    {
                        ChangeMessage(String.Format("{0}: {1} ({2})",
                            fileName,
                            LanguageResources.GetString("UnsupportedDateFormat"),
                            fileDate));
                        // The entry is dropped, the loop goes on, and the final status becomes
                        // SuccessWithWarning.
                        result = BackgroundOperationStatus.SuccessWithWarning;
                    }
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
            // Returns Success, or SuccessWithWarning if any date failed to parse.
            return result;
        }
        #endregion
    }
}
