using System;
using System.IO;

namespace TORVATRA.Driver.Common
{
    /// <summary>
    /// Versions and model numbers of Modbus data models.
    /// </summary>
    public static class ModbusVersionHelper
    {
        /// <summary>
        /// A Modbus model number ("P127AA1M0..."), compared without case and without the wildcard tail.
        /// </summary>
        public class ModelNumberStructure
        {
            private readonly string mModelNumber;

            public ModelNumberStructure(string modelNumber)
            {
                mModelNumber = (modelNumber ?? string.Empty).Trim().TrimEnd('*');
            }

            public bool Compare(ModelNumberStructure other)
            {
                return other != null && string.Equals(mModelNumber, other.mModelNumber, StringComparison.InvariantCultureIgnoreCase);
            }
        }

        public static ModelNumberStructure GetModelNumberStructure(string modelNumber)
        {
            return new ModelNumberStructure(modelNumber);
        }

        /// <summary>
        /// The version a Modbus model file is for: the name of a version folder (V followed by digits) it lies in,
        /// else "*" (any version).
        /// </summary>
        public static string GetVersion(string fileSource)
        {
            string folder = Path.GetFileName(Path.GetDirectoryName(fileSource ?? string.Empty) ?? string.Empty);
            if (folder.Length > 1 && (folder[0] == 'V' || folder[0] == 'v') && char.IsDigit(folder[1]))
            {
                return folder;
            }
            return "*";
        }
    }
}
