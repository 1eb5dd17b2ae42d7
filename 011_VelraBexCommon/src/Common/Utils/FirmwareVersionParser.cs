using System;

namespace VelraBex.Common.Common.Utils
{
    public static class FirmwareVersionParser
    {
        /// <summary>
        /// Parses firmware version into  Tuple(Major + minor). For example, 1.02 will be Tuple(1.2)
        /// </summary>
        /// <param name="firmwareVersion"></param>
        /// <returns></returns>
        public static Tuple<int, int> ParseFwVersion(string firmwareVersion)
        {
            TrimFwVersion(ref firmwareVersion);

            var versionParsed = firmwareVersion.Split('.');

            if (int.TryParse(versionParsed[0], out int major) && int.TryParse(versionParsed[1], out int minor))
            {
                return new Tuple<int, int>(major, minor);
            }

            throw new ArgumentException();
        }

        /// <summary>
        /// Parses firmware version into  Tuple(Major + hardware modification identifier). For example, 1.S.02 will be Tuple(1.S02)
        /// </summary>
        /// <param name="firmwareVersion"></param>
        /// <returns></returns>
        public static Tuple<int, string, int> ParseP1FwVersion(string firmwareVersion)
        {
            TrimFwVersion(ref firmwareVersion);

            var versionParsed = firmwareVersion.Split('.');

            if (int.TryParse(versionParsed[0], out int major) && int.TryParse(versionParsed[2], out int minor))
            {
                return new Tuple<int, string, int>(major, versionParsed[1], minor);
            }

            throw new ArgumentException();
        }

        /// <summary>
        /// Only an uppercase "V" is removed; null is left unchanged.
        /// </summary>
        public static void TrimFwVersion(ref string firmwareVersion)
        {
            if (firmwareVersion != null && firmwareVersion.StartsWith("V"))
            {
                firmwareVersion = firmwareVersion.Substring(1);
            }
        }
    }
}
