/*
 * Wraps one static, process-wide communication dispatcher and builds the serial connection proxies
 * that use it. Initialize must succeed before any other static wrapper runs, because each wrapper
 * forwards straight to the dispatcher and only logs the result. Directory entries and messages are
 * read cursor-style: a first-item call, then next-item calls until an empty string, and per-entry
 * reads always refer to the current cursor position. The common-tasks class guards each operation
 * with a cancel check and a Setup call, which pushes this proxy's COM port and protocol into the
 * shared dispatcher before the device call. The serial proxy and its factory connect these
 * operations to the element-proxy framework.
 */
using Studio.Data.Library;
using Studio.Data.Library.Connection;
using Studio.Data.Library.Device.Connection;
using Studio.Data.Model;
using Studio.Data.Model.Configuration.Connection;
using Studio.Logger;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics;
using System.IO;
using System.Runtime.InteropServices;

namespace Studio.Data.Driver.Iec103.ExtendedPlatform
{
    public partial class Iec103ExtPlatform
    {
        /// <summary>
        /// This is the only instance instanciation of CP30CALVITEC_CommDispatcher class in this Studio's execution.
        /// It will be null if Extended Platform functionality is unavailable.
        /// </summary>
        private static SyvaLin.CP30CALVITEC_CommDispatcher CALVITECComm = null;

        /// <summary>
        /// This is the working directory of the CALVITECComm dispatcher.
        /// </summary>
        private static string CALVITEC_WORKDIR = Path.Combine(Path.Combine(Path.Combine(Path.GetTempPath(), "Zallanex Electric"), "FennoZa S1 Studio"), "SyvaLin");

        /// <summary>
        /// This is the temporary file containing the CALVITECComm log.
        /// </summary>
        private static string CALVITEC_TEMPFILE = Path.Combine(CALVITEC_WORKDIR, "CALVITECCommLog.txt");


        /// <summary>
        /// Created by InitalizeConversion on first use and only cleared afterwards, never set back
        /// to null, so both clear paths guard against null only for calls made before the first
        /// InitalizeConversion.
        /// </summary>
        private static List<string> conversionMessages;

        /// <summary>
        /// This is the callback function assigned to the delegate which will be used as global callback to report all the progresses.
        /// </summary>
        public static ExtPlatformReportProgressDelegate ProgressCallback;


        // Package up the three method calls that constitute a dirlist call
        private static List<ExtPlatformDirectoryInfo> GetDirectoryListing()
        {
            // Execute the dirlist call
            if (CALVITECComm.getDirList() != 0)
            {
                // A nonzero dirlist code yields null rather than an empty list, so callers can
                // tell a failed listing from an empty directory.
                return null;
            }

            // Reassigned to a new object on every pass, so each list entry is a distinct instance
            // even though the variable is declared once.
            ExtPlatformDirectoryInfo di;

            // Open the first item in the dirlist
            string str = GetFirstItem();

            // An empty or null first item leaves this list empty, and an empty list is what gets
            // returned for a directory with no entries.
            List<ExtPlatformDirectoryInfo> diCollection = new List<ExtPlatformDirectoryInfo>();

            if (!string.IsNullOrEmpty(str))
            {
                // The dispatcher holds the cursor, so the name, size, time, type and isFile reads
                // all describe the item last selected by GetFirstItem or GetNextItem. They must
                // come before GetNextItem moves the cursor on.
                do
                {
                    di = new ExtPlatformDirectoryInfo();
                    // Read straight from the dispatcher instead of through IsFile, so unlike the
                    // other fields no debug line is written for it.
                    di.IsFile = CALVITECComm.isFile();
                    di.Name = GetFileName();
                    di.Size = GetFileSize();
                    di.Time = GetFileTime();
                    di.Type = GetFileType();

                    // Current directory and name are joined with no separator added, so with a
                    // current directory of "/logs/" and a name of "a.txt" the result is
                    // "/logs/a.txt". GetCurrentDir is called again for every entry and logs each
                    // time.
                    di.RemotePath = string.Format("{0}{1}", GetCurrentDir(), di.Name);

                    diCollection.Add(di);

                    // Get next item in dirlist
                    str = GetNextItem();
                } while (!string.IsNullOrEmpty(str));
            }

            return diCollection;
        }

        /// <summary>
        /// Creates the single dispatcher only on the first successful call. Later calls return true
        /// without using workDir and tempFile, so the directories from the first call stay in
        /// effect. A failure leaves CALVITECComm null, which keeps IsInitialized false.
        /// </summary>
        [return: MarshalAs(UnmanagedType.U1)]
        public static bool Initialize(string workDir, string tempFile)
        {
            Exception ex = null;

            try
            {
                // The null check makes repeated calls cheap: once a dispatcher exists, nothing is
                // constructed or reconfigured.
                if (CALVITECComm == null)
                {
                    CALVITECComm = new SyvaLin.CP30CALVITEC_CommDispatcher(workDir, tempFile);
                    // The return code of setProtocol is not checked here, so only a thrown
                    // exception makes Initialize return false.
                    CALVITECComm.setProtocol("ZMODEM");
                }
            }
            catch (Exception e)
            {
                ex = e;

                // The failure is reported twice, to debug output with just the message and to the
                // event log with the full exception.
                Debug.WriteLine("Studio::Data::Driver::Iec103::ExtendedPlatform::Iec103ExtPlatform::Initialize(): " + string.Format("Px30 Extended Platform functionality is not available. An exception has occurred during initialization:\n {0}", ex.Message));
                
                EventLogger.Instance.WriteException("Px30 Extended Platform functionality is not available. An exception has occurred during initialization:\n", ex);

                return false;
            }

            return true;
        }

        /// <summary>
        /// Same steps as the two-argument overload, but it uses the fixed working directory and log
        /// file built under the user's temp path by the static fields above.
        /// </summary>
        [return: MarshalAs(UnmanagedType.U1)]
        public static bool Initialize()
        {
            Exception ex = null;

            try
            {
                if (CALVITECComm == null)
                {
                    CALVITECComm = new SyvaLin.CP30CALVITEC_CommDispatcher(CALVITEC_WORKDIR, CALVITEC_TEMPFILE);
                    CALVITECComm.setProtocol("ZMODEM");
                }
            }
            catch (Exception e)
            {
                ex = e;

                Debug.WriteLine("Studio::Data::Driver::Iec103::ExtendedPlatform::Iec103ExtPlatform::Initialize(): " + string.Format("Px30 Extended Platform functionality is not available. An exception has occurred during initialization:\n {0}", ex.Message));
                
                EventLogger.Instance.WriteException("Px30 Extended Platform functionality is not available. An exception has occurred during initialization:\n", ex);

                return false;
            }

            return true;
        }
        
        /// <summary>
        /// Dropping the reference lets a later Initialize create a new dispatcher. Every wrapper
        /// that uses CALVITECComm expects Initialize to have succeeded first.
        /// </summary>
        public static void Uninitialize()
        {
            CALVITECComm = null;
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public static bool IsInitialized()
        {
            // This is the only availability check. None of the wrappers below tests for a missing
            // dispatcher themselves.
            return CALVITECComm != null;
        }

        public static void RegisterProgressCallback(ExtPlatformReportProgressDelegate del)
        {
            // Stored before the dispatcher gets the wrapper, because InternalProgressCallback
            // reads this field on every report and needs it set by the first one.
            ProgressCallback = del;
            // The dispatcher receives a Func wrapper, not the caller's delegate. Each report goes
            // dispatcher, wrapper, InternalProgressCallback, ProgressCallback, and the int the
            // caller returns is passed back to the dispatcher unchanged.
            Func<int, int, int, int, string, int> wrapper = delegate(int maxCount, int actualCount, int stop, int actualAction, string strFile)
            {
                return InternalProgressCallback(maxCount, actualCount, stop, actualAction, strFile);
            };

            CALVITECComm.setCallbackProgressDotNet35(wrapper);
        }

        public static void UnregisterProgressCallback()
        {
            // Detaches from the dispatcher before clearing the field, so the dispatcher has no
            // route to InternalProgressCallback once ProgressCallback is null.
            CALVITECComm.setCallbackProgressDotNet35(null);
            ProgressCallback = null;
        }

        public static void ClearMsgList()
        {
            CALVITECComm.clearMsgList();
        }

        public static string GetFirstMsgItem()
        {
            return CALVITECComm.getFirstMsgItem();
        }

        public static string GetNextMsgItem()
        {
            return CALVITECComm.getNextMsgItem();
        }

        public static int GetMsgItemId()
        {
            return CALVITECComm.getMsgItemID();
        }

        /// <summary>
        /// Walks the dispatcher's message list from the first item until an empty string. A message
        /// with ID 0 is kept only when includeZeroIdMsgs is true. With appendMsgId, a message
        /// "Done" with ID 5 becomes "Done [msg id: 5]". Because an empty string ends the walk, any
        /// messages after an empty one are not read.
        /// </summary>
        public static List<string> GetMessagesListRaw([MarshalAs(UnmanagedType.U1)] bool includeZeroIdMsgs, [MarshalAs(UnmanagedType.U1)] bool appendMsgId)
        {
            List<string> messages = new List<string>();

            string str = CALVITECComm.getFirstMsgItem();
            if (!string.IsNullOrEmpty(str))
            {
                int msgId;
                do
                {
                    // The ID belongs to the current message, so it has to be read before
                    // getNextMsgItem advances the cursor.
                    msgId = CALVITECComm.getMsgItemID();
                    if (msgId != 0 || includeZeroIdMsgs)
                    {
                        if (appendMsgId)
                        {
                            str = string.Format("{0} [msg id: {1}]", str, msgId);
                        }

                        messages.Add(str);
                    }

                    // Get next message
                    str = CALVITECComm.getNextMsgItem();
                } while (!string.IsNullOrEmpty(str));
            }

            return messages;
        }

        public static int SetProtocol(string newValue)
        {
            // The dispatcher code is passed back unchanged. SetConnectionType, and through it
            // Setup, treats any nonzero value as failure.
            int retVal = CALVITECComm.setProtocol(newValue);

            Debug.WriteLine("Studio::Data::Driver::Iec103::ExtendedPlatform::Iec103ExtPlatform::SetProtocol(): " + string.Format("SetProtocol(); newValue: {0}, result: {1}.", newValue, retVal));
            
            return retVal;
        }

        public static int SetComPort(string newValue)
        {
            // The dispatcher code is returned unchanged. SetParam logs an error for any nonzero
            // result, and Setup then returns -1.
            int retVal = CALVITECComm.setComPort(newValue);

            Debug.WriteLine("Studio::Data::Driver::Iec103::ExtendedPlatform::Iec103ExtPlatform::SetComPort(): " + string.Format("SetComPort(); newValue: {0}, result: {1}.", newValue, retVal));
            
            return retVal;
        }

        public static int Iec103CheckConnection()
        {
            // Reachability is checked by pulling the device ID file. Test treats only negative
            // codes as failure, so 0 and positive codes both pass.
            int retVal = CALVITECComm.extractDeviceIDFile();

            Debug.WriteLine("Studio::Data::Driver::Iec103::ExtendedPlatform::Iec103ExtPlatform::Iec103CheckConnection(): " + string.Format("ExtractDeviceIDFile() returned: {0}.", retVal));
            
            return retVal;
        }

        public static int RestartDevice()
        {
            // The common-tasks RestartDevice clears its AskForRestart flag only when this returns
            // exactly 0.
            int retVal = CALVITECComm.restartDevice();

            Debug.WriteLine("Studio::Data::Driver::Iec103::ExtendedPlatform::Iec103ExtPlatform::RestartDevice(): " + string.Format("RestartDevice(): {0}.", retVal));
            
            return retVal;
        }

        public static int SetEthernetDeviceAddress(string newValue)
        {
            int retVal = CALVITECComm.setEthernetDeviceAddress(newValue);

            Debug.WriteLine("Studio::Data::Driver::Iec103::ExtendedPlatform::Iec103ExtPlatform::SetEthernetDeviceAddress(): " + string.Format("SetEthernetDeviceAddress(); newValue: {0}, result: {1}.", newValue, retVal));
            
            return retVal;
        }

        public static int SFTPConnect()
        {
            // Like the other SFTP wrappers, this forwards the dispatcher's code unchanged and only
            // adds a debug line.
            int retVal = CALVITECComm.SFTPConnect();

            Debug.WriteLine("Studio::Data::Driver::Iec103::ExtendedPlatform::Iec103ExtPlatform::SFTPConnect(): " + string.Format("SFTPConnect();  result: {0}.", retVal));
            
            return retVal;
        }

        public static int SFTPDisconnect()
        {
            int retVal = CALVITECComm.SFTPDisconnect();

            Debug.WriteLine("Studio::Data::Driver::Iec103::ExtendedPlatform::Iec103ExtPlatform::SFTPDisconnect(): " + string.Format("SFTPDisconnect();  result: {0}.", retVal));

            return retVal;
        }

        public static int SFTPGetConnectionState()
        {
            int retVal = CALVITECComm.SFTPgetConnectionState();

            Debug.WriteLine("Studio::Data::Driver::Iec103::ExtendedPlatform::Iec103ExtPlatform::SFTPGetConnectionState(): " + string.Format("SFTPGetConnectionState();  result: {0}.", retVal));

            return retVal;
        }

        public static int CheckCommPort()
        {
            int retVal = CALVITECComm.checkCommPort();

            Debug.WriteLine("Studio::Data::Driver::Iec103::ExtendedPlatform::Iec103ExtPlatform::CheckCommPort(): " + string.Format("CheckCommPort();  result: {0}.", retVal));
            
            return retVal;
        }

        public static string GetDeviceType()
        {
            // The plain and raw variants of the device type, version and minor version each come
            // from their own dispatcher call and are returned as given, with only a debug line
            // added.
            string dt = CALVITECComm.getDeviceType();

            Debug.WriteLine("Studio::Data::Driver::Iec103::ExtendedPlatform::Iec103ExtPlatform::GetDeviceType(): " + string.Format("GetDeviceType(): '{0}'.", dt));
            
            return dt;
        }

        public static string GetRawDeviceType()
        {
            string dt = CALVITECComm.getRawDeviceType();

            Debug.WriteLine("Studio::Data::Driver::Iec103::ExtendedPlatform::Iec103ExtPlatform::GetRawDeviceType(): " + string.Format("GetRawDeviceType(): '{0}'.", dt));
            
            return dt;
        }

        public static string GetDeviceVersion()
        {
            string dt = CALVITECComm.getDeviceVersion();

            Debug.WriteLine("Studio::Data::Driver::Iec103::ExtendedPlatform::Iec103ExtPlatform::GetDeviceVersion(): " + string.Format("GetDeviceVersion(): '{0}'.", dt));
            
            return dt;
        }

        public static string GetRawDeviceVersion()
        {
            string dt = CALVITECComm.getRawDeviceVersion();

            Debug.WriteLine("Studio::Data::Driver::Iec103::ExtendedPlatform::Iec103ExtPlatform::GetRawDeviceVersion(): " + string.Format("GetRawDeviceVersion(): '{0}'.", dt));
            
            return dt;
        }

        public static string GetDeviceFNumber()
        {
            string dt = CALVITECComm.getDeviceFNumber();

            Debug.WriteLine("Studio::Data::Driver::Iec103::ExtendedPlatform::Iec103ExtPlatform::GetDeviceFNumber(): " + string.Format("GetDeviceFNumber(): '{0}'.", dt));
            
            return dt;
        }

        public static string GetDeviceMinorVersion()
        {
            string dt = CALVITECComm.getDeviceMinorVersion();

            Debug.WriteLine("Studio::Data::Driver::Iec103::ExtendedPlatform::Iec103ExtPlatform::GetDeviceMinorVersion(): " + string.Format("GetDeviceMinorVersion(): '{0}'.", dt));
            
            return dt;
        }

        public static string GetRawDeviceMinorVersion()
        {
            string dt = CALVITECComm.getRawDeviceMinorVersion();
            
            Debug.WriteLine("Studio::Data::Driver::Iec103::ExtendedPlatform::Iec103ExtPlatform::GetRawDeviceMinorVersion(): " + string.Format("GetRawDeviceMinorVersion(): '{0}'.", dt));
            
            return dt;
        }

        public static string GetDeviceManufacturer()
        {
            string strManufacturer = null;

            Debug.WriteLine("Studio::Data::Driver::Iec103::ExtendedPlatform::Iec103ExtPlatform::GetDeviceManufacturer(): " + string.Format("GetDeviceManufacturer(): '{0}'.", strManufacturer));

            return strManufacturer;
        }

        public static int ReceiveFile(string remoteFilePath, string localFilePath)
        {
            // The file is fetched into localFilePath. The full local path can be read afterwards
            // through GetReceivedFileSpec.
            int retValue = CALVITECComm.receiveFile(remoteFilePath, localFilePath);

            Debug.WriteLine("Studio::Data::Driver::Iec103::ExtendedPlatform::Iec103ExtPlatform::ReceiveFile(): " + string.Format("ReceiveFile(): remoteFilePath: '{0}', localFilePath: '{1}', result: {2}.", remoteFilePath, localFilePath, retValue));

            return retValue;
        }

        public static string GetReceivedFileSpec()
        {
            // returns local file's full path
            string strReceivedFileSpec = CALVITECComm.getReceivedFileSpec();

            Debug.WriteLine("Studio::Data::Driver::Iec103::ExtendedPlatform::Iec103ExtPlatform::GetReceivedFileSpec(): " + string.Format("GetReceivedFileSpec(): '{0}'.", strReceivedFileSpec));

            return strReceivedFileSpec;
        }

        public static int SetFile2Send(string localFilePath)
        {
            // This value is returned only when the path contains non-ASCII characters, because the
            // dispatcher is never called then. It is negative, so SendAndTransferFile stops at
            // this step.
            int retValue = -1063;
            string msg = "Studio::Data::Driver::Iec103::ExtendedPlatform::Iec103ExtPlatform::SetFile2Send(): ";
            
            // The character check runs before the dispatcher sees the path. A rejected path leaves
            // the dispatcher's pending-file state as it was.
            if (localFilePath.ContainsNonAscii())
            {
                msg += "SetFile2Send(): Non-ASCII character(s) detected in the input String.";
                Debug.WriteLine(msg);
            }
            else
            {
                retValue = CALVITECComm.SetFile2Send(localFilePath);
            }

            // Logged for both branches, so the rejected case produces two debug lines: the
            // non-ASCII notice and this result line.
            Debug.WriteLine("Studio::Data::Driver::Iec103::ExtendedPlatform::Iec103ExtPlatform::SetFile2Send(): " + string.Format("SetFile2Send(): localFilePath: '{0}', result: {1}.", localFilePath, retValue));
            
            return retValue;
        }

        public static int SendFile()
        {
            int retValue = CALVITECComm.sendFile();

            Debug.WriteLine("Studio::Data::Driver::Iec103::ExtendedPlatform::Iec103ExtPlatform::SendFile(): " + string.Format("SendFile(): {0}.", retValue));
            
            return retValue;
        }

        public static int TransferCustomerFiles()
        {
            // In SendAndTransferFile this runs only after SendFile returned 0 and the message list
            // was cleared, so the messages that follow come from this transfer.
            int retValue = CALVITECComm.transferCustomerFiles();

            Debug.WriteLine("Studio::Data::Driver::Iec103::ExtendedPlatform::Iec103ExtPlatform::TransferCustomerFiles(): " + string.Format("TransferCustomerFiles(): {0}.", retValue));

            return retValue;
        }

        public static int DeleteFile(string remoteFilePath)
        {
            int retValue = CALVITECComm.deleteFile(remoteFilePath);

            Debug.WriteLine("Studio::Data::Driver::Iec103::ExtendedPlatform::Iec103ExtPlatform::DeleteFile(): " + string.Format("DeleteFileEP(): remoteFilePath: '{0}', result: {1}.", remoteFilePath, retValue));
            
            return retValue;
        }

        public static int CmdOpenDirectory(string remoteDirPath)
        {
            // Opens remoteDirPath relative to the folder chosen last by SetDefaultFolder or
            // SetCustomFolder.
            int retValue = CALVITECComm.CmdOpenDirectory(remoteDirPath);
            
            Debug.WriteLine("Studio::Data::Driver::Iec103::ExtendedPlatform::Iec103ExtPlatform::CmdOpenDirectory(): " + string.Format("CmdOpenDirectory(): remoteDirPath: '{0}', result: {1}.", remoteDirPath, retValue));
            
            return retValue;
        }

        public static int CmdDirectoryUp()
        {
            int retValue = CALVITECComm.CmdDirectoryUp();

            Debug.WriteLine("Studio::Data::Driver::Iec103::ExtendedPlatform::Iec103ExtPlatform::CmdDirectoryUp(): " + string.Format("CmdDirectoryUp(): {0}.", retValue));
            
            return retValue;
        }

        
        public static int SetDefaultFolder()
        {
            // Chooses the default folder as the base for the following directory operations.
            // GetDirectoryListingDefault calls it first and ignores its return code.
            int retValue = CALVITECComm.setDefaultFolder();

            Debug.WriteLine("Studio::Data::Driver::Iec103::ExtendedPlatform::Iec103ExtPlatform::SetDefaultFolder(): " + string.Format("SetDefaultFolder(): {0}.", retValue));
            
            return retValue;
        }

        public static int SetCustomFolder()
        {
            // The custom-folder counterpart of SetDefaultFolder, called first by
            // GetDirectoryListingCustom with its return code ignored.
            int retValue = CALVITECComm.setCustomFolder();

            Debug.WriteLine("Studio::Data::Driver::Iec103::ExtendedPlatform::Iec103ExtPlatform::SetCustomFolder(): " + string.Format("SetCustomFolder(): {0}.", retValue));
            
            return retValue;
        }
        
        public static string GetCurrentDir()
        {
            // GetDirectoryListing prefixes every entry name with this value to build the entry's
            // RemotePath.
            string curDir = CALVITECComm.getCurrentDirectory();

            Debug.WriteLine("Studio::Data::Driver::Iec103::ExtendedPlatform::Iec103ExtPlatform::GetCurrentDir(): " + string.Format("GetCurrentDir(): '{0}'.", curDir));
            
            return curDir;
        }

        public static int SetCurrentDir(string remoteDirPath)
        {
            // it returns 1
            CALVITECComm.setCurrentDirectory(remoteDirPath);

            Debug.WriteLine("Studio::Data::Driver::Iec103::ExtendedPlatform::Iec103ExtPlatform::SetCurrentDir(): " + string.Format("SetCurrentDir(): remoteDirPath: '{0}'.", remoteDirPath));
            
            return 1;
        }

        public static int GetDirList()
        {
            // GetDirectoryListing calls the dispatcher's getDirList directly, so this logging
            // wrapper is not part of that path.
            int retValue = CALVITECComm.getDirList();

            Debug.WriteLine("Studio::Data::Driver::Iec103::ExtendedPlatform::Iec103ExtPlatform::GetDirList(): " + string.Format("GetDirList(): {0}.", retValue));
            
            return retValue;
        }

        public static int NrOfListItems()
        {
            // The dispatcher's count is returned as is. GetDirectoryListing does not use it and
            // relies on the empty-string end marker instead.
            int nr = CALVITECComm.NrOfListItems();

            Debug.WriteLine("Studio::Data::Driver::Iec103::ExtendedPlatform::Iec103ExtPlatform::NrOfListItems(): " + string.Format("NrOfListItems(): {0}.", nr));
            
            return nr;
        }

        
        public static string GetFirstItem()
        {
            // Moves the dispatcher's cursor to the first entry of the last dirlist. An empty or
            // null result means there is no entry.
            string firstItem = CALVITECComm.getFirstItem();

            Debug.WriteLine("Studio::Data::Driver::Iec103::ExtendedPlatform::Iec103ExtPlatform::GetFirstItem(): " + string.Format("GetFirstItem(): '{0}'.", firstItem));
            
            return firstItem;
        }

        public static string GetNextItem()
        {
            // Advances the cursor. An empty or null result marks the end of the list.
            string nextItem = CALVITECComm.getNextItem();

            Debug.WriteLine("Studio::Data::Driver::Iec103::ExtendedPlatform::Iec103ExtPlatform::GetNextItem(): " + string.Format("GetNextItem(): '{0}'.", nextItem));
            
            return nextItem;
        }

        public static string GetFileName()
        {
            // Like the size, time and type getters below, this reads the entry currently under the
            // cursor and returns the dispatcher's string as is. Size and time are not parsed.
            string filename = CALVITECComm.getFileName();

            Debug.WriteLine("Studio::Data::Driver::Iec103::ExtendedPlatform::Iec103ExtPlatform::GetFileName(): " + string.Format("GetFileName(): '{0}'.", filename));

            return filename;
        }

        public static string GetFileSize()
        {
            string filename = CALVITECComm.getFileSize();

            Debug.WriteLine("Studio::Data::Driver::Iec103::ExtendedPlatform::Iec103ExtPlatform::GetFileSize(): " + string.Format("GetFileSizeEP(): '{0}'.", filename));

            return filename;
        }

        public static string GetFileTime()
        {
            string filename = CALVITECComm.getFileTime();

            Debug.WriteLine("Studio::Data::Driver::Iec103::ExtendedPlatform::Iec103ExtPlatform::GetFileTime(): " + string.Format("GetFileTimeEP(): '{0}'.", filename));

            return filename;
        }

        public static string GetFileType()
        {
            string filename = CALVITECComm.getFileType();

            Debug.WriteLine("Studio::Data::Driver::Iec103::ExtendedPlatform::Iec103ExtPlatform::GetFileType(): " + string.Format("GetFileTypeEP(): '{0}'.", filename));

            return filename;
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public static bool IsFile()
        {
            // Refers to the entry under the cursor set by GetFirstItem or GetNextItem.
            bool retVal = CALVITECComm.isFile();

            Debug.WriteLine("Studio::Data::Driver::Iec103::ExtendedPlatform::Iec103ExtPlatform::IsFile(): " + string.Format("IsFile(): {0}.", retVal));

            return retVal;
        }

        public static List<ExtPlatformDirectoryInfo> GetDirectoryListingDefault(string remotePath)
        {
            // Order matters: choose the folder base, open the path inside it, and only then list.
            // Returns null when OpenSpecifiedDirectory returns false, just as a failed dirlist
            // does.
            SetDefaultFolder();

            if (!OpenSpecifiedDirectory(remotePath))
            {
                return null; 
            }

            return GetDirectoryListing();
        }

        public static List<ExtPlatformDirectoryInfo> GetDirectoryListingCustom(string remotePath)
        {
            // Same sequence as GetDirectoryListingDefault, but with the custom folder as the base.
            SetCustomFolder();

            if (!OpenSpecifiedDirectory(remotePath))
            {
                return null;
            }

            return GetDirectoryListing();
        }


        [return: MarshalAs(UnmanagedType.U1)]
        public static bool SetAuthorisationData(string strUserName, string strUserPW)
        {
            // Check input params
            if (string.IsNullOrEmpty(strUserName) || string.IsNullOrEmpty(strUserPW))
            {
                Debug.WriteLine("Studio::Data::Driver::Iec103::ExtendedPlatform::Iec103ExtPlatform::SetAuthorisationData(): " + "strUserName or strUserPW is null or empty.");
                return false;
            }

            bool bRet;
            bRet = CALVITECComm.setAuthorisationData(strUserName, strUserPW);

            // Only the result is logged. The user name and password are not written to debug
            // output.
            Debug.WriteLine("Studio::Data::Driver::Iec103::ExtendedPlatform::Iec103ExtPlatform::SetAuthorisationData(): " + string.Format("SetAuthorisationData(): {0}.", bRet));
            return bRet;
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public static bool IsUserAuthorisationValid()
        {
            bool isValid;
            // The answer comes entirely from the dispatcher. Nothing in this class caches it.
            isValid = CALVITECComm.isUserAuthorisationValid();
            
            Debug.WriteLine("Studio::Data::Driver::Iec103::ExtendedPlatform::Iec103ExtPlatform::IsUserAuthorisationValid(): " + string.Format("IsUserAuthorisationValid(): {0}.", isValid));
            
            return isValid;
        }

        public static void ClearConvertMsgList()
        {
            // Null-guarded so it also works before InitalizeConversion has created the list. The
            // prep-files library's own message list is cleared either way.
            if (conversionMessages != null)
            {
                conversionMessages.Clear();
            }

            Iec103ExtPlatformCALVITECPrepFilesDll.iDLLP30CALVITECPrepDwnldFiles_clearMsgList();
        }

        public static int InitalizeConversion()
        {
            // The list is created on the first call and emptied on later calls, so each conversion
            // starts with no messages from an earlier one.
            if (conversionMessages == null)
            {
                conversionMessages = new List<string>();
            }
            else
            {
                conversionMessages.Clear();
            }

            // The code from opening the prep-files library is returned unchanged.
            // UninitializeConversion is the matching close.
            return Iec103ExtPlatformCALVITECPrepFilesDll.iDLLP30CALVITECPrepDwnldFiles_open();
        }

        public static int UninitializeConversion()
        {
            if (conversionMessages != null)
            {
                // Emptied but kept as an object, so a later InitalizeConversion reuses it.
                conversionMessages.Clear();
            }

            return Iec103ExtPlatformCALVITECPrepFilesDll.iDLLP30CALVITECPrepDwnldFiles_close();
        }

        public static int InternalProgressCallback(int maxCount, int actualCount, int stop, int actualAction, string strFile)
        {
            // Precondition: ProgressCallback must be set. RegisterProgressCallback assigns it
            // before giving the dispatcher the wrapper that calls this method.
            return ProgressCallback.Invoke(maxCount, actualCount, stop, actualAction, strFile);
        }
    }


    /// <summary>
    /// Each override uses the same guard: give up if the proxy was canceled, then run Setup, which
    /// re-applies this proxy's COM port and protocol to the shared dispatcher, and only then call
    /// the static wrapper. On guard failure the int methods return -1, the list methods null and
    /// the bool methods false.
    /// </summary>
    public class Iec103ExtPlatformConnectionProxyCommonTasks : ExtPlatformConnectionProxyCommonTasks
    {
        public Iec103ExtPlatformConnectionProxyCommonTasks(IConnectionProxy connProxy)
            : base(connProxy)
        {
        }

        public override int RestartDevice()
        {
            if (m_connProxy.Canceled)
            {
                // Cancellation and Setup failure both return -1, so callers cannot tell them apart
                // from each other or from a dispatcher code of -1.
                return -1;
            }

            if (m_connProxy.Setup() != 0)
            {
                return -1;
            }

            int retVal = Iec103ExtPlatform.RestartDevice();
            // Only a result of exactly 0 clears AskForRestart, which the serial proxy's Test sets
            // after a successful connection check.
            if (retVal == 0)
            {
                AskForRestart = false;
            }

            return retVal;
        }
        
        public override int ReceiveFile(string remoteFile, string localFile)
        {
            if (m_connProxy.Canceled)
            {
                return -1;
            }

            if (m_connProxy.Setup() != 0)
            {
                return -1;
            }

            return Iec103ExtPlatform.ReceiveFile(remoteFile, localFile);
        }

        public override int DeleteExtPlatformFile(string remoteFile)
        {
            if (m_connProxy.Canceled)
            {
                return -1;
            }

            if (m_connProxy.Setup() != 0)
            {
                return -1;
            }

            return Iec103ExtPlatform.DeleteFile(remoteFile);
        }

        public override int SendAndTransferFile(string localFile)
        {
            if (m_connProxy.Canceled)
            {
                return -1;
            }

            if (m_connProxy.Setup() != 0)
            {
                return -1;
            }

            // SetFile2Send stops the sequence only on a negative code, so 0 and positive codes
            // continue. For a non-ASCII path its negative code is returned unchanged.
            int result = Iec103ExtPlatform.SetFile2Send(localFile);
            if (result < 0)
            {
                return result;
            }

            // Unlike the previous step, any nonzero SendFile code stops the sequence and is
            // returned.
            result = Iec103ExtPlatform.SendFile();
            if (result != 0)
            {
                return result;
            }

            // Cleared just before the transfer so the message list afterwards holds only messages
            // from TransferCustomerFiles.
            Iec103ExtPlatform.ClearMsgList();

            return Iec103ExtPlatform.TransferCustomerFiles();
        }

        public override List<ExtPlatformDirectoryInfo> GetDirectoryListingDefault(string remotePath)
        {
            if (m_connProxy.Canceled)
            {
                return null;
            }

            if (m_connProxy.Setup() != 0)
            {
                return null;
            }

            return Iec103ExtPlatform.GetDirectoryListingDefault(remotePath);
        }

        public override List<ExtPlatformDirectoryInfo> GetDirectoryListingCustom(string remotePath)
        {
            if (m_connProxy.Canceled)
            {
                return null;
            }

            if (m_connProxy.Setup() != 0)
            {
                return null;
            }

            return Iec103ExtPlatform.GetDirectoryListingCustom(remotePath);
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public override bool IsUserAuthorizationValid()
        {
            if (m_connProxy.Canceled)
            {
                return false;
            }

            if (m_connProxy.Setup() != 0)
            {
                return false;
            }

            // This override maps the "Authorization" spelling of the base class onto the
            // "Authorisation" wrapper.
            return Iec103ExtPlatform.IsUserAuthorisationValid();
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public override bool SetAuthorizationData(string username, string password)
        {
            if (m_connProxy.Canceled)
            {
                return false;
            }

            if (m_connProxy.Setup() != 0)
            {
                return false;
            }

            return Iec103ExtPlatform.SetAuthorisationData(username, password);
        }
    }


    /// <summary>
    /// Setup prepares the shared dispatcher for this serial port. Test proves the device answers.
    /// Open marks the connection opened after the base class test, and Close only clears that mark.
    /// </summary>
    public class Iec103ExtPlatformSerialConnectionProxy : SerialExtPlatformConnectionProxy
    {
        private int m_iResponse;    // DIALOG_RESULT

        private ExtPlatformConnectionProxyCommonTasks extPlatCommonTasks;

        private Iec103DeviceProxy m_pParentDevice;

        /// <summary>
        /// Only the exact name "COMPort" has an effect. Any other name returns 0 without touching
        /// the dispatcher.
        /// </summary>
        protected int SetParam(string strName, string strValue)
        {
            int nRet = 0;

            Debug.WriteLine("Iec103SerialExtPlatformConnectionProxy: SetParam: '" + strName + "' = " + strValue);

            if ((strName.CompareTo("COMPort")) == 0)
            {
                nRet = Iec103ExtPlatform.SetComPort(strValue);
                if (nRet != 0)
                {
                    Debug.WriteLine("Iec103SerialExtPlatformConnectionProxy::SetParam(): error ocurred setting parameter" + " '" + strName + "' (" + strValue + ").");
                }
            }

            return nRet;
        }

        protected int SetConnectionType()
        {
            // Re-applied on every Setup even though Initialize already chose the same protocol.
            return Iec103ExtPlatform.SetProtocol("ZMODEM");
        }

        /// <summary>
        /// The dialog result.
        /// </summary>
        [Browsable(false)]
        public int Response
        {
            get { return m_iResponse; }
            set { m_iResponse = value; }
        }

        public Iec103ExtPlatformSerialConnectionProxy(DataSerialExtPlatformConnection element)
            : base(element)
        {
            // The common-tasks object is given this proxy, so its guards use this proxy's Canceled
            // flag and Setup.
            AssociationHelper = new Iec103ExtPlatformAssociationHelper(this);
            extPlatCommonTasks = new Iec103ExtPlatformConnectionProxyCommonTasks(this);
        }

        public override bool IsExtPlatformConnection
        {
            [return: MarshalAs(UnmanagedType.U1)]
            get { return true; }
        }

        public override ExtPlatformConnectionProxyCommonTasks ExtPlatformConnProxyCommonTasks
        {
            get { return extPlatCommonTasks; }
        }

        public override int ProtocolType
        {
            // Returns 3, the same value the factory appends to its SupportedType.
            get { return 3; }
        }

        /// <summary>
        /// Returns -1 when setting the port fails and -2 when setting the protocol fails. Callers
        /// here check only for nonzero.
        /// </summary>
        public override int Setup()
        {
            if (SetParam("COMPort", TypedData.Port) != 0)
            {
                return -1;
            }

            if (SetConnectionType() != 0)
            {
                return -2;
            }

            return 0;
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public override bool Test()
        {
            mTestConnectionResult = TestConnectionResultEnum.TEST_RESULT_SUCCESS;

            if (Canceled)
            {
                return false;
            }

            if (Setup() != 0)
            {
                return false;
            }

            // The dispatcher call can throw. The exception is logged and turned into false instead
            // of propagating to the caller.
            try
            {
                int retVal = Iec103ExtPlatform.Iec103CheckConnection();
                if (retVal < 0)
                {
                    Debug.WriteLine(string.Format("Iec103SerialExtPlatformConnectionProxy::Test(): Iec103CheckConnection() failed, return code: {0}.", retVal));
                    return false;
                }
            }
            catch (Exception ex)
            {
                EventLogger.Instance.WriteException("Test connection failed. Exception occured:\n", ex);

                Debug.WriteLine("Iec103SerialExtPlatformConnectionProxy::Test(): Iec103CheckConnection() failed. Exception occured.");
                Debug.WriteLine(ex.Message);
                
                return false;
            }

            // Set only after a successful check. The common-tasks RestartDevice clears it again
            // when a restart returns 0.
            extPlatCommonTasks.AskForRestart = true;
            return true;
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public override bool Open()
        {
            if (Canceled)
            {
                return false;
            }

            // A connection already marked open returns true without running the test again.
            if (IsConnectionOpened)
            {
                return true;
            }

            // base.Test() calls the base class's implementation, not the Test override above.
            if (!base.Test())
            {
                return false;
            }

            mIsConnectionOpened = true;
            return true;
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public override bool Reopen()
        {
            // Same as Open, so it returns true at once if the connection is still marked open.
            return Open();
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public override bool Close()
        {
            // Only the flag is reset. The dispatcher and its settings stay as they are for the
            // next Setup.
            mIsConnectionOpened = false;
            return true;
        }

    }


    public class Iec103ExtPlatformSerialConnectionProxyFactory : SerialExtPlatformConnectionProxyFactory
    {
        public Iec103ExtPlatformSerialConnectionProxyFactory() : base()
        { }

        public override IElementProxy Create(IElement element)
        {
            // The as-cast yields null for any other element type, so an unsupported element
            // returns null instead of throwing.
            DataSerialExtPlatformConnection casted = element as DataSerialExtPlatformConnection;
            if (casted != null)
            {
                return new Iec103ExtPlatformSerialConnectionProxy(casted);
            }
            return null;
        }

        public override string SupportedType
        {
            /*
              Poor man's dynamic binding...
              but since every type needs a factory anyway, including this one, 
              without the protocol type param we have no way to know where to look.
            */
            get { return base.SupportedType + ",3"; }
        }

    } // end of class Iec103ExtPlatformSerialConnectionProxyFactory
}
