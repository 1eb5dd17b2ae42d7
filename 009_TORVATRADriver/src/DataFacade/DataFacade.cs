/*
 * Hands out one shared instance that maps protocol ids to compatibility comparators, compares
 * dotted version strings, builds default server data and derives a base URL from a server address.
 * The three comparators are built once in the private constructor and reused for every lookup. The
 * URL method first lets UriBuilder parse the combined scheme and address. Only when that throws
 * does it split the text by hand, and in both cases it then strips the last two path segments.
 */
using System;
using TORVATRA.Driver.Common.ModelCompatibility;
using TORVATRA.Driver.Common;
using TORVATRA.Driver.ServiceClasses;
using TORVATRA.Driver.ServiceSharedClasses;
using System.IO;

namespace TORVATRA.Driver.DataFacade
{
    public class DataFacade
    {
        private static DataFacade instance;

        private readonly CourierCompatibilityComparator _courierCompatibilityComparator;
        private readonly IEC103CompatibilityComparator _iec103CompatibilityComparator;
        private readonly ModbusCompatibilityComparator _modbusCompatibilityComparator;

        public static DataFacade Instance
        {
            get
            {
                if (instance == null)
                {
                    instance = new DataFacade();
                }

                return instance;
            }
        }

        private DataFacade()
        {
            _courierCompatibilityComparator = new CourierCompatibilityComparator();
            _iec103CompatibilityComparator = new IEC103CompatibilityComparator();
            _modbusCompatibilityComparator = new ModbusCompatibilityComparator();
        }

        /// <summary>
        /// Casts the raw id to ProtocolTypeEnum. IEC103, IEC61850 and IEC103ExtPlatform all share
        /// the IEC103 comparator, and any other value throws.
        /// </summary>
        public ICompatibilityComparator GetComparatorForType(int protocolTypeId)
        {
            switch ((ProtocolTypeEnum)protocolTypeId)
            {
                case ProtocolTypeEnum.Courier:
                    return _courierCompatibilityComparator;
                case ProtocolTypeEnum.Modbus:
                    return _modbusCompatibilityComparator;
                case ProtocolTypeEnum.IEC103:
                case ProtocolTypeEnum.IEC61850:
                case ProtocolTypeEnum.IEC103ExtPlatform:
                    return _iec103CompatibilityComparator;
                default:
                    throw new Exception("Incompatibile protocol id.");
            }
        }

        /// <summary>
        /// Both strings are parsed by System.Version, so malformed text throws. A missing part
        /// ranks below zero: "1.2" against "1.2.0" returns true, and so does "1.2" against "1.10",
        /// since 2 &lt; 10.
        /// </summary>
        public bool CheckIsVersionOlder(string versionToCheck, string version)
        {
            var firstVersion = new Version(versionToCheck);
            var secondVersion = new Version(version);

            if (firstVersion.CompareTo(secondVersion) < 0)
                return true;

            return false;
        }


        /// <summary>
        /// Builds a new SourceData on every call from the DefaultConfiguration values, wrapping the
        /// default token as OAuth2 JWT auth data.
        /// </summary>
        public SourceData GetDefaultServerData()
        {
            return new SourceData(DefaultConfiguration.DefaultServerId, DefaultConfiguration.DefaultServerAddress, (AuthData)new OAuth2WithJWTData(DefaultConfiguration.DefaultServerToken), DefaultConfiguration.DefaultServerProtocol, DefaultConfiguration.DefaultServerDescription);

        }
        /// <summary>
        /// Returns an empty string for null input. Otherwise it returns the server URL with the
        /// last two path segments removed.
        /// </summary>
        public string GetPathFromServerAddressAndAnalizeIndex(SourceData serverData)
        {
            if (serverData == null)
                return String.Empty;

            var address = serverData.Protocol.ToString() + "://" + serverData.Address;

            UriBuilder builder = null;
            try
            {
                builder = new UriBuilder(address);
            }
            catch
            {
                var addressSplited = address.Split(new string[] { "\\", "/", ":" }, StringSplitOptions.RemoveEmptyEntries);
                if (addressSplited != null && addressSplited.Length >= 4)
                {
                    int index;
                    try
                    {
                        // A numeric third piece is taken as the port, and the path starts after
                        // it. If the conversion throws, the third piece begins the path and the
                        // port stays -1, the scheme default.
                        Convert.ToInt32(addressSplited[2]);
                        index = 3;
                    }
                    catch
                    {
                        index = 2;
                    }
                    var path = addressSplited[index];
                    for (int i = index + 1; i < addressSplited.Length; i++)
                        path = Path.Combine(path, addressSplited[i]);

                    if (index == 3)
                        builder = new UriBuilder(addressSplited[0], addressSplited[1], Convert.ToInt32(addressSplited[2]), path);
                    else
                        builder = new UriBuilder(addressSplited[0], addressSplited[1], -1, path);
                }
                else
                {
                    // With fewer than four pieces, the whole address is treated as a path and then
                    // reparsed from the builder's Path.
                    builder = new UriBuilder(System.IO.Path.GetPathRoot(address), "", -1, address);
                    builder = new UriBuilder(builder.Path);
                }
            }

            // Path.GetDirectoryName is applied twice, so a path /a/b/index.xml keeps only its a
            // segment.
            builder.Path = Path.GetDirectoryName(Path.GetDirectoryName(builder.Path));

            return builder.ToString();
        }
    }
}
