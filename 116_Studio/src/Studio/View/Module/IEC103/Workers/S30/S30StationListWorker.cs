/*
 * Reads the station folders under a parent folder into a fixed array of 256 station entries, one
 * per possible two-digit hex name. Each slot starts as notPresent, and each child folder then sets
 * its slot to active or disabled from its IsActive flag. The resulting array, published in
 * readResultList, is the same shape that S30StationFoldersUpdateWorker compares against an edited
 * copy.
 */
using System;
using System.ComponentModel;
using System.Globalization;
using Melrovex.Globalization;
using Studio.Data.Driver;
using Studio.Data.Facade;
using Studio.Data.Library;
using Studio.Data.Library.Device.Connection;
using Studio.Data.Model;
using Studio.Data.Model.Configuration;
using Studio.Logger;

namespace Studio.View.Module.IEC103.Workers.S30
{
    /// <summary>
    /// Pairs a station's display name with its state; the name is fixed at construction and only
    /// the state can change.
    /// </summary>
    public class StationFolder
    {
        private StationState mState;
        private string mName;

        /// <summary>
        /// notPresent means no folder exists; active and disabled both mean a folder exists, and
        /// they differ in its IsActive flag.
        /// </summary>
        public enum StationState
        {
            notPresent = 0,
            active = 1,
            disabled = 2
        }

        public StationFolder(string name, StationState state)
        {
            mName = name;
            this.mState = state;
        }

        public string Name
        {
            get { return mName; }
        }

        public StationState State
        {
            get
            {
                return mState;
            }
            set
            {
                mState = value;
            }
        }
    }


    public class S30StationListWorker : BackgroundOperation
    {
        /// <summary>
        /// Set only after a successful ReadList; it stays unchanged when parsing throws.
        /// </summary>
        public StationFolder[] readResultList;
        public DataFileFolder[] updateResultUpdate;
        private DataFileFolder mS30SubstationsParentFolder;
        private readonly int MAX_NUMBER_OF_SUBSTATIONS = 256;

        public S30StationListWorker(DataFileFolder folder)
        {
            this.mS30SubstationsParentFolder = folder;
        }

        //BackgroundOperation
        protected override void OnDoWork(DoWorkEventArgs e)
        {
            base.OnDoWork(e);

            base.Succeeded = ReadList(e);
        }

        private bool ReadList(DoWorkEventArgs e)
        {
            DataFileFolder[] S30StationFolders = mS30SubstationsParentFolder.GetAllChildrenByType<DataFileFolder>();

            // 256 slots cover every two-digit hex name from S00 to SFF.
            StationFolder[] result = new StationFolder[MAX_NUMBER_OF_SUBSTATIONS];
            for(int i = 0; i < MAX_NUMBER_OF_SUBSTATIONS; i++) {
                result[i] = new StationFolder(string.Format("S{0:X2}",i),StationFolder.StationState.notPresent);
            }

            foreach (DataFileFolder folder in S30StationFolders)
            {
                // The name after its first character is read as hex, so SFF gives 255; a name that
                // does not parse throws, and 256 or more is rejected below.
                int index = int.Parse(folder.FolderName.Substring(1), NumberStyles.HexNumber);
                if (index >= MAX_NUMBER_OF_SUBSTATIONS || index < 0)
                {
                    throw new System.ArgumentException();
                }
                // Only stations with a folder change state here; the rest keep notPresent.
                result[index].State = folder.IsActive ? StationFolder.StationState.active : StationFolder.StationState.disabled;
            }
            readResultList = result;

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
