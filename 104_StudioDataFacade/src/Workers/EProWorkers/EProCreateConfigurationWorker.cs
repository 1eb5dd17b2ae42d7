namespace Studio.Data.Facade.Workers.EProWorkers
{
    using System.ComponentModel;
    using System.IO;

    using Melrovex.Globalization;

    using Studio.Data.Facade.FilesManagement;

    /// <summary>
    /// The e pro create configuration worker.
    /// </summary>
    public class EProCreateConfigurationWorker : EProAbstractWorker
    {
        /// <summary>
        /// The m file path.
        /// </summary>
        private string mFilePath;

        /// <summary>
        /// The m device range.
        /// </summary>
        private string mDeviceRange;

        /// <summary>
        /// Initializes a new instance of the <see cref="EProCreateConfigurationWorker"/> class.
        /// </summary>
        /// <param name="newConfigurationFilePath">
        /// The new configuration file path. 
        /// </param>
        /// <param name="deviceRange">
        /// The device range. 
        /// </param>
        /// <param name="filesManager">
        /// The file manager. 
        /// </param>
        public EProCreateConfigurationWorker(string newConfigurationFilePath, string deviceRange, IFilesManager filesManager)
            : base(filesManager)
        {
            this.mFilePath = newConfigurationFilePath;
            this.mDeviceRange = deviceRange;
        }

        /// <summary>
        /// The on do work.
        /// </summary>
        /// <param name="e">
        /// The e. 
        /// </param>
        protected override void OnDoWork(DoWorkEventArgs e)
        {
            // The base work runs first, and Succeeded is then reset so only the editor exit can
            // set it.
            base.OnDoWork(e);

            this.Succeeded = false;
            this.ChangeMessage(LanguageResources.GetString("CreatingFile") + "...");

            // The file path is quoted so a path with spaces reaches the editor as one argument. /N
            // passes the device range.
            this.LaunchEPro(new System.Collections.Generic.List<string>() { string.Format("\"{0}\"", this.mFilePath), string.Format("/N:{0}", this.mDeviceRange) });

            // This busy-wait blocks the worker thread until the exit handler or a cancel clears
            // isRunning. If LaunchEPro fails, isRunning stays false and the loop ends at once.
            while (this.isRunning)
            {
                if (this.Canceled)
                {
                    return;
                }
            }

            if (!this.Succeeded)
            {
                return;
            }

            // Validate eDRC file
            if (!File.Exists(this.mFilePath))
            {
                this.Succeeded = false;
                this.ChangeMessage(LanguageResources.GetString("CouldNotFindEProTemlateFile"));
            }
        }
    }
}
