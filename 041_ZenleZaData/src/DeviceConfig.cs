/*
 * Groups one device's name, family, protocol flag, credentials and connection as public fields.
 */
using ZenleZa.Data.Authorization;
using ZenleZa.Data.Connections;

namespace ZenleZa.Data
{
    public class DeviceConfig
    {
        public string DeviceName;

        public string DeviceFamily;

        public bool IgnoreProtocolBit = false;

        public Authorization.Authorization Auth;

        public BaseConnection Conn;
    }
}
