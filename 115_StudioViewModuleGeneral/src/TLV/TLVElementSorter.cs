namespace Studio.View.Module.General.TLV
{
    using System.Collections.Generic;
    using Studio.Data.Library;
    using Studio.Data.Library.Device;
    using Studio.View.Module.General.TLV.Elements.ConnectionsFolder;
    using Studio.View.Module.General.TLV.Elements.FileFolder;

    /// <summary>
    /// Orders tree nodes: devices by template flag then name, folders by kind, then proxies by
    /// level in the station hierarchy.
    /// </summary>
    public class TLVElementSorter : IComparer<TLVElement>, System.Collections.IComparer
    {
        #region IComparer Implementation

        public int Compare(object x, object y)
        {
            // Throws when either argument is not a TLVElement.
            return this.Compare((TLVElement)x, (TLVElement)y);
        }

        public virtual int Compare(TLVElement x, TLVElement y)
        {
            // Both elements must have Data with Data set, otherwise this throws.
            if (x.Data.Data is Studio.Data.Model.Configuration.DataDevice && y.Data.Data is Studio.Data.Model.Configuration.DataDevice)
            {
                return TLVElementSorter.CompareDevices(x, y);
            }
            // We need to sort the FileFolders by its name property. A folder on either side goes to
            // CompareFolders, so both argument orders agree.
            else if (x is FileFolderTLVElement || x is ConnectionsFolderTLVElement || y is FileFolderTLVElement || y is ConnectionsFolderTLVElement)
            {
                return TLVElementSorter.CompareFolders(x, y);
            }
            else if (x.Data is StorageProxy)
            {
                return TLVElementSorter.Compare((StorageProxy)x.Data, y.Data);
            }
            else if (x.Data is SubStationProxy)
            {
                return TLVElementSorter.Compare((SubStationProxy)x.Data, y.Data);
            }
            else if (x.Data is VoltageLevelProxy)
            {
                return TLVElementSorter.Compare((VoltageLevelProxy)x.Data, y.Data);
            }
            else if (x.Data is BayProxy)
            {
                return TLVElementSorter.Compare((BayProxy)x.Data, y.Data);
            }
            else if (x.Data is IDeviceProxy)
            {
                return TLVElementSorter.Compare((IDeviceProxy)x.Data, y.Data);
            }

            // Names are compared with culture-sensitive CompareTo; a null name on x throws.
            return x.Name.CompareTo(y.Name);
        }

        #endregion

        /// <summary>
        /// Same proxy type orders by name; otherwise the element goes after station-level proxies
        /// and before devices and user data folders.
        /// </summary>
        private static int Compare<CustomType>(CustomType proxy, IElementProxy otherProxy) where CustomType : IElementProxy
        {
            var returnValue = 0;
            if (otherProxy is CustomType)
            {
                returnValue = proxy.Name.CompareTo(otherProxy.Name);
            }
            else if (otherProxy is StorageProxy)
            {
                returnValue = 1;
            }
            else if (otherProxy is SubStationProxy)
            {
                returnValue = 1;
            }
            else if (otherProxy is VoltageLevelProxy)
            {
                returnValue = 1;
            }
            else if (otherProxy is BayProxy)
            {
                returnValue = 1;
            }
            else if (otherProxy is IDeviceProxy)
            {
                returnValue = -1;
            }
            else if (otherProxy is UserDataFolderProxy)
            {
                returnValue = -1;
            }

            // Unlisted types return 0, so they are treated as equal to this element.
            return returnValue;
        }

        /// <summary>
        /// Determines whether the first device comes before the second in the sort order.
        /// </summary>
        /// <param name="x">The first element.</param>
        /// <param name="y">The second element.</param>
        /// <returns>A negative value if the first device comes before the second, a positive value if it comes after; otherwise, 0.</returns>
        private static int CompareDevices(TLVElement x, TLVElement y)
        {
            var device1 = x.Data.Data as Studio.Data.Model.Configuration.DataDevice;
            var device2 = y.Data.Data as Studio.Data.Model.Configuration.DataDevice;

            if (device1 == null || device2 == null)
                return 0;
            // Templates sort after real devices; devices of the same kind sort by name.
            if (device1.IsTemplate == true && device2.IsTemplate == false)
                return 1;
            else if (device2.IsTemplate == true && device1.IsTemplate == false)
                return -1;
            else
                return x.Name.CompareTo(y.Name);
        }

        /// <summary>
        /// Determines whether the first folder comes before the second in the sort order.
        /// </summary>
        /// <param name="x">The first element.</param>
        /// <param name="y">The second element.</param>
        /// <returns>A negative value if the first folder comes before the second, a positive value if it comes after; otherwise, 0.</returns>
        private static int CompareFolders(TLVElement x, TLVElement y)
        {
            // User data folders go last among folders and are sorted by name.
            if (x is UserDataFolderTLVElement && !(y is UserDataFolderTLVElement))
            {
                return 1;
            }
            else if (y is UserDataFolderTLVElement && !(x is UserDataFolderTLVElement))
            {
                return -1;
            }
            // Sort user folders
            else if (x is UserDataFolderTLVElement && y is UserDataFolderTLVElement)
            {
                return x.Name.CompareTo(y.Name);
            }
            else if ((x is FileFolderTLVElement) && (y is ConnectionsFolderTLVElement))
            {
                return 1;
            }
            else if ((x is ConnectionsFolderTLVElement) && (y is FileFolderTLVElement))
            {
                return -1;
            }
            else if (x is FileFolderTLVElement && !(y is FileFolderTLVElement))
            {
                return -1;
            }
            else if (!(x is FileFolderTLVElement) && y is FileFolderTLVElement)
            {
                return 1;
            }
            else if (x is FileFolderTLVElement && y is FileFolderTLVElement)
            {
                var folder1 = x as FileFolderTLVElement;
                var folder2 = y as FileFolderTLVElement;

                if (folder1.SortIndex != folder2.SortIndex)
                {
                    // Subtraction is fine for small indexes, e.g. 2 - 5 = -3 puts index 2 first;
                    // equal indexes fall back to name.
                    return folder1.SortIndex - folder2.SortIndex;
                }
            }

            return x.Name.CompareTo(y.Name);
        }
    }
}
