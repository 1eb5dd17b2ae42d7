/*
 * Abstract base for the tasks a connection to an external platform offers: restarting the device,
 * receiving, sending and deleting remote files, listing a remote directory in a default or a
 * custom way, and checking or setting user credentials. Subclasses implement these operations
 * against the connection proxy that is handed to the constructor and kept in m_connProxy. File and
 * restart operations report an int result, and the authorization methods report a bool.
 */
using System.Collections.Generic;
using Studio.Data.Model;

using Studio.Data.Library.Device.Connection;

namespace Studio.Data.Library.Connection
{
    public abstract class ExtPlatformConnectionProxyCommonTasks
    {
        #region Protected Properties

                        //*- Protected Fields -*
        protected IConnectionProxy m_connProxy;

        #endregion

        #region Public Properties

        public bool AskForRestart
        {
            get;
            set;
        }

        #endregion


        #region  Abstract Methods

        // *- External Platform Common Tasks -*
        public abstract int RestartDevice();
        public abstract int ReceiveFile(string remoteFile, string localFile);
        public abstract int DeleteExtPlatformFile(string remoteFile);
        public abstract int SendAndTransferFile(string localFile);

        public abstract List<ExtPlatformDirectoryInfo> GetDirectoryListingDefault(string remotePath);
        public abstract List<ExtPlatformDirectoryInfo> GetDirectoryListingCustom(string remotePath);

        public abstract bool IsUserAuthorizationValid();
        public abstract bool SetAuthorizationData(string username, string password);

        #endregion

        #region Constructors

        /// <summary>
        /// AskForRestart starts as false for every new instance, and its public setter lets it be
        /// raised later.
        /// </summary>
        public ExtPlatformConnectionProxyCommonTasks(IConnectionProxy connProxy)
        {
            m_connProxy = connProxy;
            AskForRestart = false;
        }

        #endregion

    }
}
