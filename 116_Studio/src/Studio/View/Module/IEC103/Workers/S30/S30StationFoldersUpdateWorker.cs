/*
 * Applies changes in station state to the station folders under a parent folder in the data
 * container. UpdateList maps each existing child folder to a station index parsed from its hex
 * name. It then compares the old and new state arrays slot by slot, toggling IsActive, inserting a
 * new folder, or deleting the folder. Both arrays must have the same length, with index i
 * describing the same station in each, as produced by S30StationListWorker.
 */
using System;
using System.ComponentModel;
using System.Globalization;
using Melrovex.Globalization;
using Studio.Data.Facade;
using Studio.Data.Model.Configuration;

namespace Studio.View.Module.IEC103.Workers.S30
{
    public class S30StationFoldersUpdateWorker : BackgroundOperation
    {
        private IDataFacade mDataFacade;
        /// <summary>
        /// The container folder whose child folders represent the stations; new station folders are
        /// inserted under it.
        /// </summary>
        private DataFileFolder mParentFolder;
        private StationFolder[] mOldStationsConfig;
        private StationFolder[] mNewStationsConfig;

        public S30StationFoldersUpdateWorker(IDataFacade facade, DataFileFolder parentFolder, StationFolder[] oldStationsConfig, StationFolder[] newStationsConfig)
        {
            this.mDataFacade = facade;
            this.mParentFolder = parentFolder;
            this.mOldStationsConfig = oldStationsConfig;
            this.mNewStationsConfig = newStationsConfig;
        }

        //BackgroundOperation
        protected override void OnDoWork(DoWorkEventArgs e)
        {
            base.OnDoWork(e);
            base.Succeeded = UpdateList(e);
        }

        private bool UpdateList(DoWorkEventArgs e)
        {
            if (this.mOldStationsConfig.Length != this.mNewStationsConfig.Length)
            {
                // Unequal lengths throw before any folder is read or changed.
                throw new System.ArgumentException("The length of oldStations is different then length of newStations");
            }

            DataFileFolder[] S30StationFolders = mParentFolder.GetAllChildrenByType<DataFileFolder>();
            // A slot stays null for any station without an existing folder.
            DataFileFolder[] allStationFolders = new DataFileFolder[this.mOldStationsConfig.Length];
            foreach(DataFileFolder folder in S30StationFolders)
            {
                // Folder names are expected as one leading character followed by hex digits, for
                // example S1F, which parses to index 31; a name without valid hex after the first
                // character throws here.
                int stationIndex = int.Parse(folder.FolderName.Substring(1), NumberStyles.HexNumber);
                if (stationIndex >= this.mOldStationsConfig.Length || stationIndex < 0)
                {
                    // A parsed index outside the old configuration's range aborts the update with
                    // an ArgumentException, before any folder is changed.
                    throw new System.ArgumentException();
                }
                allStationFolders[stationIndex] = folder;
            }

            // Unchanged states leave the folders untouched; a station made present gets a folder
            // (inactive when disabled) and a station made notPresent loses its folder.
            for (int i = 0; i < this.mOldStationsConfig.Length; i++)
            {
                if (this.mOldStationsConfig[i].State == StationFolder.StationState.active && this.mNewStationsConfig[i].State == StationFolder.StationState.disabled)
                {
                    allStationFolders[i].IsActive = false;
                    // The folder is passed as both arguments, so the container updates it in place
                    // with the changed IsActive flag.
                    mDataFacade.MainContainer.Update(allStationFolders[i], allStationFolders[i]);
                }
                else if (this.mOldStationsConfig[i].State == StationFolder.StationState.disabled && this.mNewStationsConfig[i].State == StationFolder.StationState.active)
                {
                    allStationFolders[i].IsActive = true;
                    mDataFacade.MainContainer.Update(allStationFolders[i], allStationFolders[i]);
                }
                else if (this.mOldStationsConfig[i].State == StationFolder.StationState.notPresent && this.mNewStationsConfig[i].State != StationFolder.StationState.notPresent)
                {
                    // The new folder gets id -1, the Station type, the name S plus two upper-case
                    // hex digits (station 10 becomes S0A), the filter *.sfd;*.cfg, and is active
                    // only when the new state is active.
                    DataFileFolder folder = new DataFileFolder(-1L, (int)FileFolderEnum.Station, string.Format("S{0:X2}",i), string.Format("S{0:X2}", i), string.Empty, "*.sfd;*.cfg", this.mNewStationsConfig[i].State == StationFolder.StationState.active, mParentFolder);
                    mDataFacade.MainContainer.Insert(folder, mParentFolder);
                }
                else if (this.mOldStationsConfig[i].State != StationFolder.StationState.notPresent && this.mNewStationsConfig[i].State == StationFolder.StationState.notPresent)
                {
                    // Deletes the folder found for this slot during the scan above.
                    mDataFacade.MainContainer.Delete(allStationFolders[i], true);
                }
            }

            // Any failure surfaces as an exception rather than a false return, so a normal exit
            // always reports success.
            return true;
        }

        protected override void OnRunWorkerCompleted(RunWorkerCompletedEventArgs e)
        {
            try
            {

            }
            finally
            {
                base.OnRunWorkerCompleted(e);
            }
        }
    }
}
