/*
 * Holds URI scheme prefixes as string constants, and the private constructor keeps the class from
 * being instantiated.
 */
namespace TORVATRA.Driver.Common
{
    public sealed class Prefix
    {
        public const string Https = "https://";

        public const string Http = "http://";

        public const string Ftp = "ftp://";

        public const string Box = "box://";

        private Prefix()
        {
        }
    }
}
