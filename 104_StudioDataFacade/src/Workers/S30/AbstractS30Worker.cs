/*
 * Base class for background workers that drive an S30 unit through the static Iec103S30 driver.
 * The constructor binds an error list, OnDoWork attaches the driver's progress event to
 * ReportProgress, cancelling forwards to the driver, and completion detaches the handler. Each
 * protected wrapper calls one driver operation, returns its integer code unchanged and turns a
 * nonzero code into a localized message in errMessage. The other helpers walk the studio model:
 * they find station folders under a device, list the .sfd files in a station, and insert a
 * DataFile entry only when no child already points to the same path.
 */
using Melrovex.Globalization;
using Studio.Data.Library;
using Studio.Data.Library.Device.Connection;
using Studio.Data.Model;
using Studio.Data.Model.Configuration;
using Studio.Data.Driver.Iec103.S30;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using Studio.Data.Driver;
using Studio.Data.Driver.File;

namespace Studio.Data.Facade.Workers.S30
{
    public abstract class AbstractS30Worker : AbstractConnectionRelatedWorker
    {

		/// <summary>
		/// Calls Iec103S30.ResetCancel first, because the driver state is static and shared, and
		/// OnRunWorkerCanceled calls ActionCancel on it. When conn is given, the error list comes
		/// from that connection. When conn is null, the worker uses the Iec103 driver manager's
		/// communication error list instead, which relies on DataFacade already being set by
		/// base(facade).
		/// </summary>
		public AbstractS30Worker(IConnectionProxy conn, IDataFacade facade)
            : base(facade)
        {
			this.ConnectionProxy = conn;
            Iec103S30.ResetCancel();
			if (conn != null)
			{
				this.InitErrorListWrapper(conn, AErrorListWrapper.ErrorListSource.Communication);
			}
			else
			{
				IDriverManager driverManager = this.DataFacade.Drivers.GetManager((int)ProtocolTypeEnum.Iec103);
				this.ErrorListWrapper = driverManager.GetErrorListWrapper(AErrorListWrapper.ErrorListSource.Communication);
			}
        }

        /// <summary>
        /// The handler is added to the type-level ProgressChanged event after base.OnDoWork
        /// returns. Because the event is static, each subscription must be matched by the removal
        /// in OnRunWorkerCompleted; otherwise the worker stays referenced and keeps receiving
        /// progress.
        /// </summary>
        protected override void OnDoWork(DoWorkEventArgs e)
        {
            base.OnDoWork(e);

            Iec103S30.ProgressChanged += new EventHandler<AProgressMonitorEventArgs>(OnS30ProgressChanged);
        }

        /// <summary>
        /// Asks the driver to cancel its running action before the base class handles the
        /// cancellation.
        /// </summary>
        protected override void OnRunWorkerCanceled()
        {
            Iec103S30.ActionCancel();
            base.OnRunWorkerCanceled();
        }

        /// <summary>
        /// Removing a newly created delegate works because delegates compare equal when their
        /// target and method match. The handler is detached before the base completion logic runs.
        /// </summary>
        protected override void OnRunWorkerCompleted(RunWorkerCompletedEventArgs e)
        {
            Iec103S30.ProgressChanged -= new EventHandler<AProgressMonitorEventArgs>(OnS30ProgressChanged);
            base.OnRunWorkerCompleted(e);
        }

        /// <summary>
        /// Passes on the driver's current progress value only while this worker is busy, so events
        /// that arrive after it has finished are ignored.
        /// </summary>
        protected void OnS30ProgressChanged(object sender, AProgressMonitorEventArgs arg)
        {
            if (IsBusy)
            {
                ReportProgress(arg.ProgressCurrent);
            }
        }

        /// <summary>
        /// Like the other wrappers, this returns the raw driver code and leaves errMessage null on
        /// 0. Codes are mapped per method, not globally: here -2 means NotLoggedIn, while Connect
        /// and DeleteFile map -2 to NoResponseFromS30. For example, a result of 9 sets
        /// CommunicationCancelledByUser and 9 is still returned, so callers can tell a cancellation
        /// from a failure. Unlisted codes, including positive ones, give UnknownError.
        /// </summary>
        protected int ExtractFile(string szRemoteFilePath, string szTargetFilePath, bool bConvertSFDtoComtrade, string szStfDate, string szStfTime, out string errMessage)
        {
            errMessage = null;
            int res = Iec103S30.ExtractFile(szRemoteFilePath, szTargetFilePath, bConvertSFDtoComtrade,szStfDate,szStfTime);
            if (res != 0)
            {
                switch (res)
                {
                    case -1:
                        errMessage = LanguageResources.GetString("S30NotConnected");
                        break;
                    case -2:
                        errMessage = LanguageResources.GetString("NotLoggedIn");
                        break;
                    case -3:
                        errMessage = LanguageResources.GetString("CannotExtractRemoteFile");
                        break;
                    case -4:
                        errMessage = LanguageResources.GetString("SfdComtradeConversionErrorOccurred");
                        break;
                    case 9:
                        errMessage = LanguageResources.GetString("CommunicationCancelledByUser");
                        break;
                    case 10:
                        errMessage = LanguageResources.GetString("ConnectionTerminatedByTheCommunicationPartner");
                        break;
                    default:
                        errMessage = LanguageResources.GetString("UnknownError");
                        break;
                }
            }

            return res;
        }

        /// <summary>
        /// Opens the session through the driver. Here -3 maps to InvalidPassword, and any code
        /// other than 0, -1, -2 or -3 gives UnknownError.
        /// </summary>
        protected int Connect(out string errMessage)
        {
            errMessage = null;
            int res = Iec103S30.Connect();
            if (res != 0)
            {
                switch (res)
                {
                    case -1:
                        errMessage = LanguageResources.GetString("S30NotConnected");
                        break;
                    case -2:
                        errMessage = LanguageResources.GetString("NoResponseFromS30");
                        break;
                    case -3:
                        errMessage = LanguageResources.GetString("InvalidPassword");
                        break;
                    default:
                        errMessage = LanguageResources.GetString("UnknownError");
                        break;
                }
            }

            return res;
        }

		/// <summary>
		/// Unlike most wrappers, this one treats a positive 1 as a known failure and gives
		/// GeneralError for it instead of UnknownError.
		/// </summary>
		protected int ChangeDir(string strPath, out string errMessage)
		{
			errMessage = null;
			int res = Iec103S30.ChangeDir(strPath);
			if (res != 0)
			{
				switch (res)
				{
					case 1:
						errMessage = LanguageResources.GetString("GeneralError");
						break;
					case -1:
						errMessage = LanguageResources.GetString("S30NotConnected");
						break;
					case -2:
						errMessage = LanguageResources.GetString("NotLoggedIn");
						break;
					case -3:
						errMessage = LanguageResources.GetString("OperationFail");
						break;
					default:
						errMessage = LanguageResources.GetString("UnknownError");
						break;
				}
			}

			return res;
		}
        /// <summary>
        /// There is no mapping for 9 here, so a cancel result from this call shows up as
        /// UnknownError.
        /// </summary>
        protected int DeleteFile(string remoteFileName, out string errMessage)
        {
            errMessage = null;
            int res = Iec103S30.DeleteFile(remoteFileName);
            if (res != 0)
            {
                switch (res)
                {
                    case -1:
                        errMessage = LanguageResources.GetString("S30NotConnected");
                        break;
                    case -2:
                        errMessage = LanguageResources.GetString("NoResponseFromS30");
                        break;
                    case -3:
                        errMessage = LanguageResources.GetString("UnableToDeleteFile");
                        break;
                    case 10:
                        errMessage = LanguageResources.GetString("ConnectionTerminatedByTheCommunicationPartner");
                        break;
                    default:
                        errMessage = LanguageResources.GetString("UnknownError");
                        break;
                }
            }

            return res;
        }

        /// <summary>
        /// Only -502 goes through String.Format, which adds a period after the localized timeout
        /// text; formatExcel is passed straight to the driver.
        /// </summary>
        protected int CreateProt(bool formatExcel, out string errMessage)
        {
            errMessage = null;
            int res = Iec103S30.CreateProt(formatExcel);
            if (res != 0)
            {
                switch (res)
                {
                    case -502:
			            errMessage = String.Format("{0}.", LanguageResources.GetString("TimeoutWhenWaitingToCreateDailyLog")); 
                        break;
                    case -2:
                        errMessage = LanguageResources.GetString("NoResponseFromS30");
                        break;
                    case -1:
                        errMessage = LanguageResources.GetString("S30NotConnected");
                        break;
                    default:
                        errMessage = LanguageResources.GetString("UnknownError");
                        break;
                }
            }
            
            return res;
        }

        /// <summary>
        /// The folder path, both filters and bOnlyDistRecs go to the driver unchanged. A result of
        /// 1 gives GeneralError and 9 gives CommunicationCancelledByUser.
        /// </summary>
        protected int RetrieveFilesStructFile(string folderPath, string filterName, string filterDate, bool bOnlyDistRecs, out string errMessage)
        {
            errMessage = null;
            int res = Iec103S30.RetrieveFilesStructFile(folderPath, filterName, filterDate, bOnlyDistRecs);
            if (res != 0)
            {
                switch (res)
                {
                    case 1:
                        errMessage = LanguageResources.GetString("GeneralError");
                        break;
                    case -1:
                        errMessage = LanguageResources.GetString("S30NotConnected");
                        break;
                    case -2:
                        errMessage = LanguageResources.GetString("NotLoggedIn");
                        break;
                    case 9:
                        errMessage = LanguageResources.GetString("CommunicationCancelledByUser");
                        break;
                    default:
                        errMessage = LanguageResources.GetString("UnknownError");
                        break;
                }
            }
            return res;
        }

        /// <summary>
        /// Only -501 and 1 have their own messages; every other nonzero code from the parse becomes
        /// UnknownError.
        /// </summary>
        protected int ParseFilesFromDataStructFile(bool onlyDistRecs,out string errMessage)
        {
            errMessage = null;
            int res = Iec103S30.ParseFilesFromDataStructFile(onlyDistRecs);
            if (res != 0)
            {
                switch (res)
                {
                    case -501:
                        errMessage = LanguageResources.GetString("CannotOpenDataStructureFileForRead");
                        break;
                    case 1:
                        errMessage = LanguageResources.GetString("GeneralError");
                        break;
                    default:
                        errMessage = LanguageResources.GetString("UnknownError");
                        break;
                }
            }
            return res;
        }

        /// <summary>
        /// Cancel (9) and partner disconnect (10) get their own messages here, besides -1 and -2;
        /// any other nonzero result becomes UnknownError.
        /// </summary>
        protected int RetrieveDirStructFile(out string errMessage)
        {
            errMessage = null;
            int res = Iec103S30.RetrieveDirStructFile();
            if (res != 0)
            {
                switch (res)
                {
                    case -1:
                        errMessage = LanguageResources.GetString("S30NotConnected");
                        break;
                    case -2:
                        errMessage = LanguageResources.GetString("NoResponseFromS30");
                        break;
                    case 9:
                        errMessage = LanguageResources.GetString("CommunicationCancelledByUser");
                        break;
			        case 10:
				        errMessage = LanguageResources.GetString("ConnectionTerminatedByTheCommunicationPartner");
				        break;
					default:
						errMessage = LanguageResources.GetString("UnknownError");
						break;
                }
            }
            return res;
        }

        /// <summary>
        /// Only -500 has a specific message; every other nonzero result becomes UnknownError.
        /// </summary>
        protected int ParseStationsFromDirStructFile(out string errMessage)
        {
            errMessage = null;
            int res = Iec103S30.ParseStationsFromDirStructFile();
            if (res != 0)
            {
                switch (res)
                {
                    case -500:
                        errMessage = LanguageResources.GetString("UnableToParseS30DirectoryStructureFile");
                        break;
                    default:
                        errMessage = LanguageResources.GetString("UnknownError");
                        break;
                }
            }
            return res;
        }

        /// <summary>
        /// Scans only the direct children of parent. Children without an IFileProxy are skipped,
        /// paths are compared case-insensitively with the invariant culture, and the loop stops at
        /// the first match. For example, a child whose path is C:\Data\REC.SFD matches
        /// c:\data\rec.sfd.
        /// </summary>
        protected bool IsFileProxyInStudioElement(IElement parent, string filePath)
        {
            bool res = false;
            foreach (IElement elem in parent.Elements)
            {
                IFileProxy iFile = DataFacade.Proxies[elem] as IFileProxy;
                if (iFile != null && iFile.Path.Equals(filePath, StringComparison.InvariantCultureIgnoreCase))
                {
                    res = true;
                    break;
                }
            }
            return res;
        }


        protected DataFileFolder[] GetStationsFromDevice(DataDevice device)
        {
            DataFileFolder[] folders = device.GetAllChildrenByType<DataFileFolder>();
            //il folder dove ci sono le stazioni e' quello di tipo 16
            DataFileFolder folder = null;
            // The loop does not stop at the first hit: if several folders have FolderTypeId 16,
            // the last one in the array wins. When none matches, the method returns null rather
            // than an empty array, so callers must check for null.
            foreach (DataFileFolder f in folders)
            {
                if (f.FolderTypeId == 16)
                {
                    folder = f;
                }
            }
            if (folder != null)
            {
                return folder.GetAllChildrenByType<DataFileFolder>();
            }
            return null;
        }

        protected List<S30FileInfo> GetSfdFilesFromStation(DataFileFolder station)
        {
            List<S30FileInfo> list = new List<S30FileInfo>();
            DataFile[] files = station.GetAllChildrenByType<DataFile>();
            foreach (DataFile f in files)
            {
                // The extension is taken from the full path and lower-cased, so .SFD and .sfd both
                // match while .sfdx does not. Each entry carries the original name, date and time
                // stored on the DataFile, not its current file name.
                string fileExtension = Path.GetExtension(FileUtilities.GetFullPath(f)).ToLower();
                if (fileExtension.Equals(".sfd"))
                {
                    S30FileInfo s30file = new S30FileInfo();
                    s30file.Date = f.OriginalDate;
                    s30file.Name = f.OriginalName;
                    s30file.Time = f.OriginalTime;
                    list.Add(s30file);
                }
            }
            return list;
        }

        /// <summary>
        /// The insert is skipped when a direct child's proxy already reports destinationFilePath,
        /// compared without case. Otherwise the new DataFile is named after the last part of the
        /// destination path (rec01.sfd from C:\Data\rec01.sfd). It keeps the original name, date
        /// and time and is inserted under parent through the main container.
        /// </summary>
        protected void S30FileCreateEntry(string destinationFilePath, string orgFileName, string orgFileDate, string orgFileTime, DataFileFolder parent)
        {
            if (IsFileProxyInStudioElement(parent, destinationFilePath) == false)
            {
                DataFile file = new DataFile(-1, Path.GetFileName(destinationFilePath), string.Empty, parent,orgFileName,orgFileDate,orgFileTime);
                DataFacade.MainContainer.Insert(file, parent);
            }
        }

    }
}
