/*
 * Reads measurement values through the Courier file library for the file identified by mlFileId.
 * CreateStructure turns each measurement cell of that file into an ACourierReadoutSetting in the
 * possible-settings collection. The readout iteration then asks the library for all cell values in
 * one call, and the settings read those values back cell by cell. Disposing closes the measurement
 * file only while mIsOpened is set.
 */
namespace Studio.Data.Driver.Courier
{
    using Studio.Data.Driver.File;
    using System.Runtime.ExceptionServices;
    using System.Runtime.InteropServices;

    public class ACourierReadoutFile : AFileReadout
    {
        protected int mlFileId;
        protected bool mIsOpened;

        public ACourierReadoutFile()
        {
            bool flag = false;
            try
            {
                this.mIsOpened = false;
                flag = true;
            }
            finally
            {
                if (!flag)
                {
                    base.Dispose(true);
                }
            }
        }

        private void CloseMeasurementFile()
        {
            if (this.mIsOpened)
            {
                ACourierFileDll.CFWCloseMeasurementFile(this.mlFileId);
            }
        }

        public override int CyclicReadoutStep(ISetting setting)
        {
            return 0;
        }

        /// <summary>
        /// Reads the values of all the measurement cells from the device at once.
        /// </summary>
        protected override unsafe int CyclicReadoutIterationAtOnce()
        {
            // Pinning the progress and cancel fields gives the native call fixed addresses it can
            // use while it runs. Any non-zero native result is reported as -1.
            fixed (int* pProgress = &this.m_iProgress)
            fixed (int* pCancel = &this.m_iCancel)
            {
                return ACourierFileDll.CourierRequestGetMeasurementValues(this.mlFileId, pProgress, pCancel) == 0 ? 0 : -1;
            }
        }

        public override void ReleaseDescriptor()
        {
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public override bool IsOpened()
        {
            return this.mIsOpened;
        }

        private int CreateStructure()
        {
            int cellsCount = ACourierFileDll.CFWGetMeasurementCellsCount(this.mlFileId);
            // A count of zero or less leaves the collection untouched. Otherwise the cell indices
            // run from 0 to cellsCount minus one; for example, 3 cells give indices 0, 1 and 2.
            if (0 < cellsCount)
            {
                int iIndex = 0;
                do
                {
                    ISetting item = new ACourierReadoutSetting(this.mlFileId, iIndex);
                    ((System.Collections.ObjectModel.Collection<ISetting>) this.m_pPossibleSettingsCollection).Add(item);
                    iIndex++;
                }
                while (iIndex < cellsCount);
            }
            return 0;
        }

        [HandleProcessCorruptedStateExceptions]
        protected override void Dispose([MarshalAs(UnmanagedType.U1)] bool A_0)
        {
            // Only an explicit dispose closes the file; the finalizer path runs just the base
            // cleanup. The finally makes the base cleanup run even if closing the file throws.
            if (A_0)
            {
                try
                {
                    this.CloseMeasurementFile();
                }
                finally
                {
                    base.Dispose(true);
                }
            }
            else
            {
                base.Dispose(false);
            }
        }
    }
}
