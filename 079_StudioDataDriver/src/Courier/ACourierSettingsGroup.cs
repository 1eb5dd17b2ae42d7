/*
 * A settings group whose Column and Visible values are fetched from ACourierFileDll on each read,
 * using the file, group, column and cell ids held by the base class.
 */
namespace Studio.Data.Driver.Courier
{
    using Studio.Data.Driver.File;
    using System;
    using System.Runtime.ExceptionServices;
    using System.Runtime.InteropServices;

    [Serializable]
    public class ACourierSettingsGroup : ASettingsGroup
    {
        /// <summary>
        /// Returns the stored column id, whereas Column asks the native library every time.
        /// </summary>
        internal int InternalColumnId
        {
            get
            {
                return this.m_iColumnId;
            }
        }

        public ACourierSettingsGroup(string name, int fileId, int groupId, int columnId) : base(name, fileId, groupId, columnId)
        {
        }

        public ACourierSettingsGroup()
        {
        }

        private void Cleanup()
        {
        }

        /// <summary>
        /// Passes t to CFWCopyGroupTo together with this group's file and group ids, and returns
        /// whatever that call returns.
        /// </summary>
        public int CopyTo(int t)
        {
            return ACourierFileDll.CFWCopyGroupTo(this.m_lFileId, this.m_iGroupId, t);
        }

        [HandleProcessCorruptedStateExceptions]
        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                try
                {
                    this.Cleanup();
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

        /// <summary>
        /// Not cached. ACourierFileConverter keys its column pairs by this value and treats
        /// negative results as "not a column".
        /// </summary>
        public override int Column
        {
            get
            {
                return ACourierFileDll.CFWGetSettingColumn(this.m_lFileId, this.m_iGroupId, this.m_iColumnId, this.m_iCellId);
            }
        }

        /// <summary>
        /// True only for groups whose stored column id is -1.
        /// </summary>
        public virtual bool IsGroupAllowingCopy
        {
            [return: MarshalAs(UnmanagedType.U1)]
            get
            {
                return (this.m_iColumnId == -1);
            }
        }

        /// <summary>
        /// Only the setter is overridden here; it writes the base class's name field directly.
        /// </summary>
        public override string Name
        {
            set
            {
                this.m_strName = value;
            }
        }

        /// <summary>
        /// True only when the accessible flag query returns exactly 1. Any other value, including
        /// error codes, reads as not visible.
        /// </summary>
        public override bool Visible
        {
            [return: MarshalAs(UnmanagedType.U1)]
            get
            {
                return (ACourierFileDll.CFWGetGroupFlag(this.m_lFileId, this.m_iGroupId, this.m_iColumnId, CFWFlagId.eCFW_FLG_ACCESSIBLE) == 1);
            }
        }
    }
}
