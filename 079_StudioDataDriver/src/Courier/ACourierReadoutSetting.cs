/*
 * Presents one measurement cell of a Courier measurement file as a read-only setting. The file id
 * and cell index are stored at construction. Each read of Value, Row or Column goes back to the
 * file library with that id and index, so the results follow the file's latest readout. MinValue,
 * MaxValue and StepSize all return the current value, all setters are ignored, and InitialValue
 * holds only what ResetInitialValue last captured.
 */
namespace Studio.Data.Driver.Courier
{
    using Studio.Data.Driver.File;
    using System;
    using System.Collections.ObjectModel;
    using System.Collections.Generic;
    using System.Runtime.ExceptionServices;
    using System.Runtime.InteropServices;

    [Serializable]
    public class ACourierReadoutSetting : ASettingElement, ISetting
    {
        private int m_lFileId;
        private int m_iCellId;
        private string m_InitialValue;

        /// <summary>
        /// The cell name is read from the library only once, here. GenericId is set to the cell
        /// index, so GUID strings such as "2" are unique only within one file.
        /// </summary>
        public unsafe ACourierReadoutSetting(int lFileId, int iCellId)
        {
            bool flag = false;
            try
            {
                this.m_lFileId = lFileId;
                this.m_iCellId = iCellId;
                base.GenericId = iCellId;
                sbyte* numPtr = ACourierFileDll.CFWGetMeasurementCellName(this.m_lFileId, this.m_iCellId);
                base.Name = new string(numPtr);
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

        /// <summary>
        /// Sets the file id and cell index to -1 and never sets a name; Value, Row and Column still
        /// pass the -1 pair to the library.
        /// </summary>
        public ACourierReadoutSetting()
        {
            bool flag = false;
            try
            {
                this.m_lFileId = -1;
                this.m_iCellId = -1;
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

        [HandleProcessCorruptedStateExceptions]
        protected override void Dispose([MarshalAs(UnmanagedType.U1)] bool A_0)
        {
            if (A_0)
            {
                try
                {
                    this.ReleaseManaged();
                }
                finally
                {
                    base.Dispose(true);
                }
            }
            else
            {
                try
                {
                    this.ReleaseUnmanaged();
                }
                finally
                {
                    base.Dispose(false);
                }
            }
        }

        private void ReleaseManaged()
        {
        }

        private void ReleaseUnmanaged()
        {
        }

        public virtual ISetting.tagDataType Type
        {
            get
            {
                return ISetting.tagDataType.Readout;
            }
        }

        /// <summary>
        /// Each read builds a new string from the library's current cell value, so repeated reads
        /// call the library every time.
        /// </summary>
        public virtual unsafe string Value
        {
            get
            {
                return new string(ACourierFileDll.CFWGetMeasurementCellValue(this.m_lFileId, this.m_iCellId));
            }
            set
            {
            }
        }

        /// <summary>
        /// Null until ResetInitialValue has been called.
        /// </summary>
        public virtual string InitialValue
        {
            get
            {
                return this.m_InitialValue;
            }
        }

        public virtual void ResetInitialValue()
        {
            // Takes a copy of the live cell value; later readouts change Value but leave this copy
            // as it is.
            this.m_InitialValue = this.Value;
        }

        public virtual string ValuePresentation
        {
            get
            {
                return this.Value;
            }
        }

        /// <summary>
        /// MaxValue, MinValue and StepSize each return the current Value, and their setters discard
        /// whatever is assigned.
        /// </summary>
        public virtual string MaxValue
        {
            get
            {
                return this.Value;
            }
            set
            {
            }
        }

        public virtual string MinValue
        {
            get
            {
                return this.Value;
            }
            set
            {
            }
        }

        public virtual string StepSize
        {
            get
            {
                return this.Value;
            }
            set
            {
            }
        }

        public override bool Visible
        {
            [return: MarshalAs(UnmanagedType.U1)]
            get
            {
                return true;
            }
        }

        public override bool Enabled
        {
            [return: MarshalAs(UnmanagedType.U1)]
            get
            {
                return true;
            }
        }

        public virtual bool EnabledFPC
        {
            [return: MarshalAs(UnmanagedType.U1)]
            get
            {
                return true;
            }
        }

        /// <summary>
        /// Always reported as unmodified, which matches the setters that ignore input.
        /// </summary>
        public virtual bool Modified
        {
            [return: MarshalAs(UnmanagedType.U1)]
            get
            {
                return false;
            }
        }

        /// <summary>
        /// Returns a new empty list on every call, so no indexed values are exposed.
        /// </summary>
        public virtual ReadOnlyCollection<string> IndexStrings
        {
            get
            {
                return new List<string>().AsReadOnly();
            }
        }

        public virtual string Unit
        {
            get
            {
                return string.Empty;
            }
        }

        public override bool IsGroup
        {
            [return: MarshalAs(UnmanagedType.U1)]
            get
            {
                return false;
            }
        }

        public virtual int Row
        {
            get
            {
                // Asks the library on every read rather than storing the row, and Column does the
                // same.
                return ACourierFileDll.CFWGetMeasurementCellRow(this.m_lFileId, this.m_iCellId);
            }
        }

        public virtual int Column
        {
            get
            {
                return ACourierFileDll.CFWGetMeasurementCellColumn(this.m_lFileId, this.m_iCellId);
            }
        }

        public virtual bool CapeExportable
        {
            [return: MarshalAs(UnmanagedType.U1)]
            get
            {
                return false;
            }
        }

        public virtual unsafe string CapeType
        {
            get
            {
                // Builds an empty string from a one-byte buffer that holds only the terminator.
                sbyte* numPtr = stackalloc sbyte[1];
                numPtr[0] = 0;
                return new string(numPtr);
            }
        }

        public virtual string GUID
        {
            get { return GenericId.ToString(); }
        }

        public virtual ReadOnlyCollection<ISetting> DependentSettings
        {
            get
            {
                // Returns a new empty collection on every read, so no setting is listed as
                // dependent on this one.
                return new ReadOnlyCollection<ISetting>(new List<ISetting>());
            }
        }

        public virtual string DefaultValue
        {
            get
            {
                return string.Empty;
            }
            set
            {
            }
        }
    }
}
