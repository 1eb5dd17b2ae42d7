using System;
using System.Diagnostics;
using System.Runtime.InteropServices;
using Studio.Data.Driver.File;

namespace Studio.Data.Driver.Courier
{
    /// <summary>
    /// Loading the DNP points file into its tree of items, storing its comments, and the
    /// transfers of the points configuration to and from the device.
    /// </summary>
    public partial class ACourierDNPFile
    {
        /// <summary>
        /// Item id of the root of a points file.
        /// </summary>
        private const int RootItemId = 0;

        public override int Read()
        {
            if (!DriverManager.GetInstance().DNPBridgeInitialized)
            {
                return (int)Error.LibraryNotInitialized;
            }
            ReleaseDescriptor();
            IntPtr pNativeStr = Marshal.StringToHGlobalAnsi(FullFileName);
            try
            {
                unsafe
                {
                    m_lFileId = ACourierDNPDll.CourierDnpOpenFile((sbyte*)pNativeStr);
                }
            }
            finally
            {
                Marshal.FreeHGlobal(pNativeStr);
            }
            if (!IsOpened())
            {
                Debug.WriteLine("Studio::Data::Driver::Courier::ACourierDNPFile::Read(): "
                    + "CourierDnpOpenFile() failed [" + m_lFileId.ToString() + "].");
                m_lFileId = IdxInitValue;
                return (int)Error.OperationFailed;
            }
            mSettings.Clear();
            AddItems(mSettings, RootItemId, GetVersion());
            FileHeaderDescriptionLoad();
            return (int)Error.OK;
        }

        /// <summary>
        /// Hands the header description to the bridge as the file comments.
        /// </summary>
        protected override unsafe int FileHeaderDescriptionStore()
        {
            if (!IsOpened())
            {
                return -1;
            }
            IntPtr pNativeStr = Marshal.StringToHGlobalAnsi(UserHeaderDescription ?? String.Empty);
            try
            {
                return ACourierDNPDll.CourierDnpSetFileComments(FileId, (sbyte*)pNativeStr) == 0 ? 0 : -1;
            }
            finally
            {
                Marshal.FreeHGlobal(pNativeStr);
            }
        }

        /// <summary>
        /// Sends the points configuration of the file to the device.
        /// </summary>
        public override int Upload()
        {
            if (!IsOpened() && Read() != (int)Error.OK)
            {
                return (int)Error.OperationFailed;
            }
            return ACourierDNPDll.CourierDnpSendData(FileId) == 0 ? (int)Error.OK : (int)Error.OperationFailed;
        }

        /// <summary>
        /// Reads the points configuration of the device into the file and stores it.
        /// </summary>
        public override int DownloadFast()
        {
            if (!IsOpened() && Read() != (int)Error.OK)
            {
                return (int)Error.OperationFailed;
            }
            if (ACourierDNPDll.CourierDnpExtractData(FileId) != 0)
            {
                return (int)Error.OperationFailed;
            }
            return Write();
        }

        private unsafe Dnp3Version GetVersion()
        {
            CourierDnpFileInfo info = new CourierDnpFileInfo();
            if (ACourierDNPDll.CourierDnpGetFileInfo(FileId, &info) != 0)
            {
                return Dnp3Version.Dnp3Unknown;
            }
            return (Dnp3Version)info.version;
        }

        /// <summary>
        /// Adds the children of an item: a group for an item with children, a setting otherwise.
        /// </summary>
        private unsafe void AddItems(ASettingsGroup parent, int lParentId, Dnp3Version version)
        {
            for (int ix = 0; ; ix++)
            {
                int lItemId = ACourierDNPDll.CourierDnpGetItemChildId(ix, lParentId, FileId);
                if (lItemId < 0)
                {
                    break;
                }
                CourierDnpItemDesc desc = new CourierDnpItemDesc();
                ACourierDNPDll.CourierDnpGetItemDesc(lItemId, FileId, &desc);
                string name = desc.name == null ? String.Empty : new string(desc.name);
                if (ACourierDNPDll.CourierDnpGetItemChildId(0, lItemId, FileId) >= 0)
                {
                    ACourierDNPSettingsGroup group = new ACourierDNPSettingsGroup(name, FileId, lItemId, version);
                    AddItems(group, lItemId, version);
                    parent.AddChild(group);
                }
                else
                {
                    parent.AddChild(new ACourierDNPSetting(name, FileId, lItemId, version));
                }
            }
        }
    }
}
