using System;
using System.Collections.Generic;
using VelraBex.Common.Common;
using VelraBex.Common.Common.Utils;
using VelraBex.Common.VF2File;
using VelraBex.Infrastructure.Domain.Device;

namespace RelayCom.FileDevice
{
    /// <summary>
    /// Device identity from the header of a configuration file ("Key=Value" lines before the
    /// first section).
    /// </summary>
    public class FileDeviceInfo : IFileDeviceInfo
    {
        public string DeviceType { get; set; }
        public string FirmwareVersion { get; set; }
        public string OrderCode { get; set; }
        public string SerialNumber { get; set; }
    }

    public static class FileDeviceHelper
    {
        /// <summary>
        /// An enumerator over the file's lines, unpacking gzip or zip files; null when the file
        /// cannot be read.
        /// </summary>
        public static VF2Enumerator GetEnumerator(ConfigurationStructure structure, string fileName, VF2ErrorLogger errorLogger, bool isAdvancedLogic)
        {
            if (!FileHelper.CanReadFile(fileName))
            {
                return null;
            }

            IEPFileReader reader = ZipHelper.IsZipFile(fileName) ? new ZipFileReader(structure)
                : IsGzip(fileName) ? new GzipFileReader(structure, isAdvancedLogic)
                : (IEPFileReader)new PlainFileReader(structure);
            return new VF2Enumerator(reader, fileName, errorLogger);
        }

        public static IFileDeviceInfo GetFileInfo(VF2Enumerator enumerator, VF2ErrorLogger errorLogger)
        {
            var values = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
            enumerator.Brake = "[";
            while (enumerator.MoveNext())
            {
                var line = enumerator.Current;
                int separator = line.IndexOf('=');
                if (separator > 0)
                {
                    values[line.Substring(0, separator).Trim()] = line.Substring(separator + 1).Trim();
                }
            }

            string Get(string key) => values.TryGetValue(key, out var value) ? value : null;
            return new FileDeviceInfo
            {
                DeviceType = Get("DeviceType"),
                FirmwareVersion = Get("FirmwareVersion"),
                OrderCode = Get("OrderCode"),
                SerialNumber = Get("SerialNumber")
            };
        }

        private static bool IsGzip(string fileName)
        {
            using (var stream = System.IO.File.OpenRead(fileName))
            {
                return stream.ReadByte() == 0x1F && stream.ReadByte() == 0x8B;
            }
        }
    }
}
