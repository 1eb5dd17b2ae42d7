// Stand-in for the WIA (Windows Image Acquisition) COM interop: the members the scanner code calls.
// There is no WIA service here, so the device manager lists no devices; nothing is scanned.
using System;
using System.Collections.Generic;
using System.IO;

namespace WIA
{
    public enum WiaDeviceType
    {
        UnspecifiedDeviceType = 0,
        ScannerDeviceType = 1,
        CameraDeviceType = 2,
        VideoDeviceType = 3
    }

    public enum WIA_DEVICE_INFO_PROPERTY_ID
    {
        WIA_DIP_DEV_ID = 2,
        WIA_DIP_VEND_DESC = 3,
        WIA_DIP_DEV_DESC = 4,
        WIA_DIP_DEV_TYPE = 5,
        WIA_DIP_DEV_NAME = 7,
        WIA_DIP_DRIVER_VERSION = 15
    }

    public enum WIA_DEVICE_PROPERTY_ID
    {
        WIA_DPS_HORIZONTAL_RESOLUTION = 3090,
        WIA_DPS_VERTICAL_RESOLUTION = 3091
    }

    public static class FormatID
    {
        public const string wiaFormatJPEG = "{B96B3CAE-0728-11D3-9D7B-0000F81EF32E}";
    }

    public interface DeviceManager
    {
        DeviceInfos DeviceInfos { get; }
    }

    public class DeviceManagerClass : DeviceManager
    {
        public DeviceInfos DeviceInfos { get; } = new DeviceInfos();
    }

    /// <summary>
    /// 1-based, as the COM collection.
    /// </summary>
    public class DeviceInfos
    {
        private readonly List<DeviceInfo> items = new List<DeviceInfo>();

        public int Count => items.Count;

        public DeviceInfo this[object index] => items[Convert.ToInt32(index) - 1];
    }

    public class DeviceInfo
    {
        public WiaDeviceType Type { get; set; }

        public Device Connect() => throw new InvalidOperationException("No WIA device is attached.");
    }

    public class Device
    {
        public Properties Properties { get; } = new Properties();

        public Items Items { get; } = new Items();
    }

    public class Properties
    {
        private readonly Dictionary<object, Property> items = new Dictionary<object, Property>();

        public Property this[object index] => items[index];
    }

    public class Property
    {
        private object value;

        public object get_Value() => value;

        public void set_Value(ref object newValue) => value = newValue;
    }

    public class Items
    {
        private readonly List<Item> items = new List<Item>();

        public Item this[object index] => items[Convert.ToInt32(index) - 1];
    }

    public class Item
    {
        public object Transfer(string formatId) => throw new InvalidOperationException("No WIA device is attached.");
    }

    public class Vector
    {
        public object BinaryData { get; set; }
    }

    public class ImageFile
    {
        public Vector FileData { get; } = new Vector();

        public void SaveFile(string fileName) => File.WriteAllBytes(fileName, (byte[])FileData.BinaryData);
    }
}
