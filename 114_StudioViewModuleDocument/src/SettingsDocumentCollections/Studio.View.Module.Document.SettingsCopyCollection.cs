/*
 * Holds copied setting elements together with the file name, device type and device model they
 * came from. CompareCollectionOrgin decides whether two such collections are compatible by device.
 * ToArray flattens the collection into its raw elements.
 */
using System.Collections.Generic;
using Studio.Data.Driver;

namespace Studio.View.Module.Document.SettingsDocumentCollections
{
    public class SettingsCopyCollection : List<SettingsCopyValue>
    {
        public string FileName { get; set; }
        public string DeviceType { get; set; }
        public string DeviceModel { get; set; }

        /// <summary>
        /// compare collection from settingsTreeView to
        /// clipBoard by Device type and device model
        /// </summary>
        /// <param name="comparedCollection"></param>
        /// <returns></returns>
        public bool CompareCollectionOrgin(SettingsCopyCollection comparedCollection)
        {
            if (DeviceType == null || comparedCollection.DeviceType == null
                || DeviceModel == null || comparedCollection.DeviceModel == null)
            {
                return true;
            }

            if (DeviceType?.Trim() == comparedCollection.DeviceType?.Trim())
            {
                return DeviceModel?.Trim() == comparedCollection.DeviceModel?.Trim();
            }
            else
            {
                return false;
            }
        }

        /// <summary>
        /// Returns each entry's Item in list order, including null items, as plain objects rather
        /// than SettingsCopyValue wrappers.
        /// </summary>
        public object[] ToArray()
        {
            List<object> elements = new List<object>();

            foreach (SettingsCopyValue p in this)
            {
                elements.Add(p.Item);
            }

            return elements.ToArray();
        }
    }

    public class SettingsCopyValue
    {
        public ISettingElement Item { get; private set; }
        public string Path { get; private set; }
        /// <summary>
        /// False when Item is null. Otherwise it reports the element's own group flag.
        /// </summary>
        public bool IsGroup
        {
            get
            {
                if (Item == null)
                {
                    return false;
                }

                return Item.IsGroup;
            }
        }

        public SettingsCopyValue(ISettingElement item, string path)
        {
            Item = item;
            Path = path;
        }
    }
}
